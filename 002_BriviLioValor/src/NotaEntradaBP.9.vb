' Loads entry-note items and the payables tied to an entry note from the data layer into business
' objects, and saves or deletes those payables. Each read asks a data object from FabricaDeDados
' for a DbDataReader, passing this class's BDados, then copies every column into a BO property,
' turning DBNull into Nothing, String.Empty or 0. The deletes first load or build the payable BOs,
' then call _consultar before _excluir on each one. The three-key delete gets its list from
' _consultarContaAPagarDeNotaEntrada, so that method's zero-key checks guard it too. Each reader
' is closed in a Finally block, whether mapping succeeds or throws.
Partial Public Class NotaEntradaBP
#Region "Item Nota Entrada"

    ''' <summary>
    ''' Returns one item for the user, entry and item keys, or Nothing when the query yields no row.
    ''' The ByRef parameters are only read here and never assigned, so the caller's variables are
    ''' left as they were.
    ''' </summary>
    Friend Function _obterItemNotaEntrada(ByRef CdPessoaUsuaria As Int32, ByRef NoEntrada As Int32, ByRef NoItem As Int32) As ItemNotaEntradaBO
        ' Zero counts as a key that was not given, and the checks run before any database access.
        ' They run in order, so with CdPessoaUsuaria = 0 and NoItem = 0 only the CdPessoaUsuaria
        ' message is raised.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoEntrada = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código NoEntrada para pesquisa")
        If NoItem = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código NoItem para pesquisa")

        ' The object comes from FabricarItemNotaEntradaDAL, and its _obter runs the keyed query.
        Dim ItemNotaEntradabll = FabricaDeDados.FabricarItemNotaEntradaDAL
        ' Starts as Nothing so the Finally block can tell whether _obter ever returned a reader
        ' before it tries to close it.
        Dim lerDados As System.Data.Common.DbDataReader = Nothing
        ' Stays Nothing unless a row is read, and that Nothing is the method's not-found result.
        Dim ItemNotaEntrada As ItemNotaEntradaBO = Nothing

        Try
            lerDados = ItemNotaEntradabll._obter(BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            ' Only the first row is read. Any further rows are ignored, and the reader is closed
            ' in Finally.
            If lerDados.Read Then
                ' The item is built with the same BDados this class uses, so later calls on the
                ' returned BO work against that same data context.
                Dim _ItemNotaEntrada As New ItemNotaEntradaBO(BDados)
                With _ItemNotaEntrada
                    ' Each column is tested for DBNull before it is assigned, because a DBNull
                    ' cannot be converted into a typed property. Nothing gives a value-type
                    ' property its default, such as 0. The reader's Item throws
                    ' IndexOutOfRangeException for any column name missing from the result set,
                    ' and that error reaches the Catch.
                    If Not lerDados.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = lerDados.Item("Cd_Cfop") Else .CdCfop = Nothing
                    ' Unlike Cd_Cfop above, a NULL Cd_CfopItem becomes String.Empty and not
                    ' Nothing.
                    If Not lerDados.Item("Cd_CfopItem") Is DBNull.Value Then .CdCfopItem = lerDados.Item("Cd_CfopItem") Else .CdCfopItem = String.Empty
                    If Not lerDados.Item("Cd_Kardex") Is DBNull.Value Then .CdKardex = lerDados.Item("Cd_Kardex") Else .CdKardex = Nothing
                    If Not lerDados.Item("Cd_Operacao") Is DBNull.Value Then .CdOperacao = lerDados.Item("Cd_Operacao") Else .CdOperacao = Nothing
                    If Not lerDados.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = lerDados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not lerDados.Item("Cd_ProdutoItem") Is DBNull.Value Then .CdProdutoItem = lerDados.Item("Cd_ProdutoItem") Else .CdProdutoItem = Nothing
                    If Not lerDados.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = lerDados.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not lerDados.Item("No_CstPisCofins") Is DBNull.Value Then .NoCstPisCofins = lerDados.Item("No_CstPisCofins") Else .NoCstPisCofins = Nothing
                    If Not lerDados.Item("No_Entrada") Is DBNull.Value Then .NoEntrada = lerDados.Item("No_Entrada") Else .NoEntrada = Nothing
                    If Not lerDados.Item("No_Item") Is DBNull.Value Then .NoItem = lerDados.Item("No_Item") Else .NoItem = Nothing
                    If Not lerDados.Item("No_NaturezaReceita") Is DBNull.Value Then .NoNaturezaReceita = lerDados.Item("No_NaturezaReceita") Else .NoNaturezaReceita = Nothing
                    ' A NULL tax situation becomes String.Empty, as do the other text columns
                    ' further down, so callers can use these as strings without a null check.
                    If Not lerDados.Item("No_SitTributaria") Is DBNull.Value Then .NoSitTributaria = lerDados.Item("No_SitTributaria") Else .NoSitTributaria = String.Empty
                    If Not lerDados.Item("Qt_UnidadeItem") Is DBNull.Value Then .QtUnidadeItem = lerDados.Item("Qt_UnidadeItem") Else .QtUnidadeItem = Nothing
                    If Not lerDados.Item("Tx_DescontoItem") Is DBNull.Value Then .TxDescontoItem = lerDados.Item("Tx_DescontoItem") Else .TxDescontoItem = Nothing
                    If Not lerDados.Item("Tx_Icms") Is DBNull.Value Then .TxIcms = lerDados.Item("Tx_Icms") Else .TxIcms = Nothing
                    If Not lerDados.Item("Tx_IcmsRegistroEntrada") Is DBNull.Value Then .TxIcmsRegistroEntrada = lerDados.Item("Tx_IcmsRegistroEntrada") Else .TxIcmsRegistroEntrada = Nothing
                    If Not lerDados.Item("Tx_IPI") Is DBNull.Value Then .TxIPI = lerDados.Item("Tx_IPI") Else .TxIPI = Nothing
                    If Not lerDados.Item("Vl_BaseCalculoIcms") Is DBNull.Value Then .VlBaseCalculoIcms = lerDados.Item("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = Nothing
                    If Not lerDados.Item("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value Then .VlBaseCalculoICMSRegistroEntrada = lerDados.Item("Vl_BaseCalculoICMSRegistroEntrada") Else .VlBaseCalculoICMSRegistroEntrada = Nothing
                    If Not lerDados.Item("Vl_BaseCalculoIcmsSt") Is DBNull.Value Then .VlBaseCalculoIcmsSt = lerDados.Item("Vl_BaseCalculoIcmsSt") Else .VlBaseCalculoIcmsSt = Nothing
                    If Not lerDados.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then .VlBaseCalculoIcmsStAnterior = lerDados.Item("Vl_BaseCalculoIcmsStAnterior") Else .VlBaseCalculoIcmsStAnterior = Nothing
                    If Not lerDados.Item("Vl_BCCofins") Is DBNull.Value Then .VlBCCofins = lerDados.Item("Vl_BCCofins") Else .VlBCCofins = Nothing
                    If Not lerDados.Item("Vl_BCPis") Is DBNull.Value Then .VlBCPis = lerDados.Item("Vl_BCPis") Else .VlBCPis = Nothing
                    If Not lerDados.Item("Vl_CredIcms") Is DBNull.Value Then .VlCredIcms = lerDados.Item("Vl_CredIcms") Else .VlCredIcms = Nothing
                    If Not lerDados.Item("Vl_DescontoItem") Is DBNull.Value Then .VlDescontoItem = lerDados.Item("Vl_DescontoItem") Else .VlDescontoItem = Nothing
                    If Not lerDados.Item("Vl_Despesas") Is DBNull.Value Then .VlDespesas = lerDados.Item("Vl_Despesas") Else .VlDespesas = Nothing
                    If Not lerDados.Item("Vl_DespesaTotal") Is DBNull.Value Then .VlDespesaTotal = lerDados.Item("Vl_DespesaTotal") Else .VlDespesaTotal = Nothing
                    If Not lerDados.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = lerDados.Item("Vl_Frete") Else .VlFrete = Nothing
                    If Not lerDados.Item("Vl_IcmsStAnterior") Is DBNull.Value Then .VlIcmsStAnterior = lerDados.Item("Vl_IcmsStAnterior") Else .VlIcmsStAnterior = Nothing
                    If Not lerDados.Item("Vl_IcmsSTItem") Is DBNull.Value Then .VlIcmsSTItem = lerDados.Item("Vl_IcmsSTItem") Else .VlIcmsSTItem = Nothing
                    If Not lerDados.Item("Vl_IpiItem") Is DBNull.Value Then .VlIpiItem = lerDados.Item("Vl_IpiItem") Else .VlIpiItem = Nothing
                    If Not lerDados.Item("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value Then .VlIsentasOuNaoTributadaRegistroEntrada = lerDados.Item("Vl_IsentasOuNaoTributadaRegistroEntrada") Else .VlIsentasOuNaoTributadaRegistroEntrada = Nothing
                    If Not lerDados.Item("Vl_OutrasRegistroEntrada") Is DBNull.Value Then .VlOutrasRegistroEntrada = lerDados.Item("Vl_OutrasRegistroEntrada") Else .VlOutrasRegistroEntrada = Nothing
                    If Not lerDados.Item("Vl_RateioAcrescimoGeral") Is DBNull.Value Then .VlRateioAcrescimoGeral = lerDados.Item("Vl_RateioAcrescimoGeral") Else .VlRateioAcrescimoGeral = Nothing
                    If Not lerDados.Item("Vl_RateioDescontoGeral") Is DBNull.Value Then .VlRateioDescontoGeral = lerDados.Item("Vl_RateioDescontoGeral") Else .VlRateioDescontoGeral = Nothing
                    If Not lerDados.Item("Vl_TotalItem") Is DBNull.Value Then .VlTotalItem = lerDados.Item("Vl_TotalItem") Else .VlTotalItem = Nothing
                    If Not lerDados.Item("Vl_UnitFinal") Is DBNull.Value Then .VlUnitFinal = lerDados.Item("Vl_UnitFinal") Else .VlUnitFinal = Nothing
                    If Not lerDados.Item("Vl_UnitNota") Is DBNull.Value Then .VlUnitNota = lerDados.Item("Vl_UnitNota") Else .VlUnitNota = Nothing
                    ' Ds_Operacao, Nm_ProdutoItem, Fl_VendBomba, Ds_ClassificacaoFiscal and
                    ' Cd_Unidade must all come back in the item query's result set. If one is
                    ' missing, Item throws and no item is returned.
                    If Not lerDados.Item("Ds_Operacao") Is DBNull.Value Then .DsOperacao = lerDados.Item("Ds_Operacao") Else .DsOperacao = String.Empty
                    If Not lerDados.Item("Nm_ProdutoItem") Is DBNull.Value Then .NmProdutoItem = lerDados.Item("Nm_ProdutoItem") Else .NmProdutoItem = String.Empty
                    If Not lerDados.Item("Fl_VendBomba") Is DBNull.Value Then .FlVendBomba = lerDados.Item("Fl_VendBomba") Else .FlVendBomba = String.Empty
                    If Not lerDados.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then .DsClassificacaoFiscal = lerDados.Item("Ds_ClassificacaoFiscal") Else .DsClassificacaoFiscal = String.Empty
                    If Not lerDados.Item("Cd_Unidade") Is DBNull.Value Then .CdUnidade = lerDados.Item("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not lerDados.Item("No_CstSaida") Is DBNull.Value Then .NoCstSaida = lerDados.Item("No_CstSaida") Else .NoCstSaida = String.Empty
                    ' The PIS and COFINS base, rate and value columns fall back to an explicit 0
                    ' on NULL instead of Nothing.
                    If Not lerDados.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then .VlBaseCalculoCofins = lerDados.Item("Vl_BaseCalculoCofins") Else .VlBaseCalculoCofins = 0
                    If Not lerDados.Item("Tx_AliquotaCofins") Is DBNull.Value Then .TxAliquotaCofins = lerDados.Item("Tx_AliquotaCofins") Else .TxAliquotaCofins = 0
                    If Not lerDados.Item("Vl_Cofins") Is DBNull.Value Then .VlCofins = lerDados.Item("Vl_Cofins") Else .VlCofins = 0
                    If Not lerDados.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then .VlBaseCalculoPIS = lerDados.Item("Vl_BaseCalculoPIS") Else .VlBaseCalculoPIS = 0
                    If Not lerDados.Item("Tx_AliquotaPIS") Is DBNull.Value Then .TxAliquotaPIS = lerDados.Item("Tx_AliquotaPIS") Else .TxAliquotaPIS = 0
                    If Not lerDados.Item("Vl_PIS") Is DBNull.Value Then .VlPIS = lerDados.Item("Vl_PIS") Else .VlPIS = 0
                    'Novos campos tabela itemnota
                    If Not lerDados.Item("Vl_BCFCPSTItem") Is DBNull.Value Then .VlBCFCPSTItem = lerDados.Item("Vl_BCFCPSTItem") Else .VlBCFCPSTItem = Nothing
                    ' Like the other numeric fields, a NULL rate here falls back to Nothing, which
                    ' is the property type's default.
                    If Not lerDados.Item("Tx_FCPSTItem") Is DBNull.Value Then .TxFCPSTItem = lerDados.Item("Tx_FCPSTItem") Else .TxFCPSTItem = Nothing
                    If Not lerDados.Item("Vl_FCPSTItem") Is DBNull.Value Then .VlFCPSTItem = lerDados.Item("Vl_FCPSTItem") Else .VlFCPSTItem = Nothing
                    If Not lerDados.Item("Tx_DiferencaAliquotaIcms") Is DBNull.Value Then .TxDiferencaAliquotaIcms = lerDados.Item("Tx_DiferencaAliquotaIcms") Else .TxDiferencaAliquotaIcms = Nothing
                    If Not lerDados.Item("Vl_OutrasDiferencaAliquota") Is DBNull.Value Then .VlOutrasDiferencaAliquota = lerDados.Item("Vl_OutrasDiferencaAliquota") Else .VlOutrasDiferencaAliquota = Nothing
                    If Not lerDados.Item("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value Then .VlBaseCalculoDiferencaAliquotaICMS = lerDados.Item("Vl_BaseCalculoDiferencaAliquotaICMS") Else .VlBaseCalculoDiferencaAliquotaICMS = Nothing
                    ' The checksum is copied as text, with String.Empty when NULL, so the BO
                    ' carries it along with the rest of the row.
                    If Not lerDados.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = lerDados.Item("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
                ' The local is set only after every column is mapped, so a mapping error never
                ' hands back a half-filled item.
                ItemNotaEntrada = _ItemNotaEntrada
            End If
        Catch ex As Exception
            ' The error goes on to the caller, and the Finally below still closes the reader
            ' first.
            Throw ex
        Finally
            ' Closes the reader on success, on the not-found path and on error. The Nothing check
            ' covers the case where _obter threw before a reader was assigned.
            If Not lerDados Is Nothing Then lerDados.Close()
        End Try

        ' Nothing here means no matching row was found.
        Return ItemNotaEntrada
    End Function

#End Region
#Region "Conta a pagar de nota de entrada"


    ''' <summary>
    ''' Saving is left entirely to the BO's own _salvar. The same instance is returned, so any state
    ''' _salvar sets on it is visible through the return value. BDados is not reassigned here, so
    ''' the BO uses whatever it was given when it was created.
    ''' </summary>
    Friend Function _salvarContaAPagarDeNotaEntrada(ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) As ContaAPagarDeNotaEntradaBO
        With ContaAPagarDeNotaEntradaBO
            ._salvar()
        End With
        Return ContaAPagarDeNotaEntradaBO
    End Function

    ''' <summary>
    ''' Deletes one payable picked out by all five keys, including CdTipoNF and NoContasAPagar,
    ''' which the three-key overload below takes from the query instead.
    ''' </summary>
    Friend Sub _excluirContaAPagarDeNotaEntrada(ByVal CdPessoaUsuaria As Int32, ByVal CdFornecedor As Int32, ByVal CdTipoNF As Byte, ByVal NoContasAPagar As Int32, ByVal NoNota As Int32)
        Dim ContaAPagarDeNotaEntrada As New ContaAPagarDeNotaEntradaBO(BDados)
        With ContaAPagarDeNotaEntrada
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFornecedor = CdFornecedor
            .CdTipoNF = CdTipoNF
            .NoContasAPagar = NoContasAPagar
            .NoNota = NoNota
            ' The record is loaded by the keys set above before the delete, and both calls act on
            ' this same instance.
            ._consultar()
            ._excluir()
        End With
    End Sub


    ''' <summary>
    ''' Deletes every payable of this user, supplier and note. A zero key throws in the query before
    ''' anything is deleted. An empty list deletes nothing and raises no error. If one delete
    ''' throws, the payables already processed stay deleted and the rest are skipped.
    ''' </summary>
    Friend Sub _excluirContaAPagarDeNotaEntrada(ByVal CdPessoaUsuaria As Int32, ByVal CdFornecedor As Int32, ByVal NoNota As Int32)
        Dim ListaContaAPagarDeNotaEntrada As List(Of ContaAPagarDeNotaEntradaBO) = _consultarContaAPagarDeNotaEntrada(CdPessoaUsuaria, CdFornecedor, NoNota)
        For Each CP In ListaContaAPagarDeNotaEntrada
            With CP
                ' Each listed BO gets this class's BDados before its own load and delete run.
                CP.DefinirBDados(BDados)
                ' Each payable is reloaded from the keys mapped out of the query row, including
                ' CdTipoNF and NoContasAPagar, and only then deleted.
                CP._consultar()
                CP._excluir()
            End With
        Next
    End Sub


    ''' <summary>
    ''' Returns every payable matching the user, supplier and note. The result is an empty list,
    ''' never Nothing, when no rows match.
    ''' </summary>
    Friend Function _consultarContaAPagarDeNotaEntrada(ByVal CdPessoaUsuaria As Int32, ByVal CdFornecedor As Int32, ByVal NoNota As Int32) As List(Of ContaAPagarDeNotaEntradaBO)
        ' As in the item lookup, a zero key means not given and is rejected before the database is
        ' touched. The first failing check wins.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
        If CdFornecedor = 0 Then Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdFornecedor para pesquisa")
        If NoNota = 0 Then Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoNota para pesquisa")

        ' The object comes from FabricarContaAPagarDeNotaEntradaDAL, and its _consultar runs the
        ' filtered query.
        Dim ContaAPagarDeNotaEntradabll = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
        Dim lerDados As System.Data.Common.DbDataReader = Nothing
        Dim ListaContaAPagarDeNotaEntrada As New List(Of ContaAPagarDeNotaEntradaBO)

        Try
            ' The data object's argument order puts CdFornecedor before CdPessoaUsuaria, unlike
            ' this method's signature. Both are Int32, so swapping them would still compile but
            ' filter on the wrong keys.
            lerDados = ContaAPagarDeNotaEntradabll._consultar(BDados, CdFornecedor, CdPessoaUsuaria, 0, 0, NoNota, String.Empty)
            ' Every row becomes its own BO, so the list keeps the order in which the reader
            ' returns rows.
            While lerDados.Read
                ' Each BO is built with this class's BDados, so callers can run _consultar,
                ' _salvar or _excluir on it directly.
                Dim itemContaAPagarDeNotaEntrada = New ContaAPagarDeNotaEntradaBO(BDados)
                With itemContaAPagarDeNotaEntrada
                    If Not lerDados.Item("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = lerDados.Item("Cd_Fornecedor") Else .CdFornecedor = Nothing
                    If Not lerDados.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = lerDados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    ' A NULL type becomes Nothing, which for the Byte CdTipoNF used by the
                    ' five-key delete means 0.
                    If Not lerDados.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = lerDados.Item("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Not lerDados.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = lerDados.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not lerDados.Item("No_Nota") Is DBNull.Value Then .NoNota = lerDados.Item("No_Nota") Else .NoNota = Nothing
                    If Not lerDados.Item("Cd_BancoContaAPagar") Is DBNull.Value Then .CdBancoContaAPagar = lerDados.Item("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = Nothing
                    If Not lerDados.Item("Cd_FPag") Is DBNull.Value Then .CdFPag = lerDados.Item("Cd_FPag") Else .CdFPag = Nothing
                    If Not lerDados.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = lerDados.Item("Cd_Pessoa") Else .CdPessoa = Nothing
                    If Not lerDados.Item("Cd_TipoContaAPagar") Is DBNull.Value Then .CdTipoContaAPagar = lerDados.Item("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = Nothing
                    ' NULL dates become Nothing, which a Date property turns into its minimum
                    ' value rather than an empty one.
                    If Not lerDados.Item("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = lerDados.Item("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not lerDados.Item("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = lerDados.Item("Dt_Vencimento") Else .DtVencimento = Nothing
                    If Not lerDados.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then .IcLancamentoFeitoPeloSistema = lerDados.Item("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = Nothing
                    If Not lerDados.Item("Id_DocumentoFornecedor") Is DBNull.Value Then .IdDocumentoFornecedor = lerDados.Item("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If Not lerDados.Item("No_CodigoBarras") Is DBNull.Value Then .NoCodigoBarras = lerDados.Item("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
                    ' NoContasAPagar and CdTipoNF are mapped here, so the three-key delete can
                    ' reload each payable by its full key.
                    If Not lerDados.Item("No_ContasAPagar") Is DBNull.Value Then .NoContasAPagar = lerDados.Item("No_ContasAPagar") Else .NoContasAPagar = Nothing
                    If Not lerDados.Item("No_SeqDespesa") Is DBNull.Value Then .NoSeqDespesa = lerDados.Item("No_SeqDespesa") Else .NoSeqDespesa = Nothing
                    If Not lerDados.Item("No_Situacao") Is DBNull.Value Then .NoSituacao = lerDados.Item("No_Situacao") Else .NoSituacao = Nothing
                    If Not lerDados.Item("Qt_DiasProtesto") Is DBNull.Value Then .QtDiasProtesto = lerDados.Item("Qt_DiasProtesto") Else .QtDiasProtesto = Nothing
                    If Not lerDados.Item("Vl_Acrescimo") Is DBNull.Value Then .VlAcrescimo = lerDados.Item("Vl_Acrescimo") Else .VlAcrescimo = Nothing
                    If Not lerDados.Item("Vl_Debito") Is DBNull.Value Then .VlDebito = lerDados.Item("Vl_Debito") Else .VlDebito = Nothing
                    If Not lerDados.Item("Vl_Descontos") Is DBNull.Value Then .VlDescontos = lerDados.Item("Vl_Descontos") Else .VlDescontos = Nothing
                    If Not lerDados.Item("Vl_MoraDiaria") Is DBNull.Value Then .VlMoraDiaria = lerDados.Item("Vl_MoraDiaria") Else .VlMoraDiaria = Nothing
                    If Not lerDados.Item("Vl_MoraMulta") Is DBNull.Value Then .VlMoraMulta = lerDados.Item("Vl_MoraMulta") Else .VlMoraMulta = Nothing
                    If Not lerDados.Item("Vl_Pagamentos") Is DBNull.Value Then .VlPagamentos = lerDados.Item("Vl_Pagamentos") Else .VlPagamentos = Nothing
                    If Not lerDados.Item("Vl_SaldoDebito") Is DBNull.Value Then .VlSaldoDebito = lerDados.Item("Vl_SaldoDebito") Else .VlSaldoDebito = Nothing
                    If Not lerDados.Item("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = lerDados.Item("Nm_Fornecedor") Else .NmFornecedor = String.Empty
                    If Not lerDados.Item("Ds_ContaAPagar") Is DBNull.Value Then .DsContaAPagar = lerDados.Item("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
                    ' This column name has no underscore, unlike its neighbours, and it must match
                    ' the result set exactly or Item throws.
                    If Not lerDados.Item("DsSituacao") Is DBNull.Value Then .DsSituacao = lerDados.Item("DsSituacao") Else .DsSituacao = String.Empty
                    If Not lerDados.Item("Ds_FPag") Is DBNull.Value Then .DsFPag = lerDados.Item("Ds_FPag") Else .DsFPag = String.Empty
                    ' The checksum is kept as text, with String.Empty when NULL, like the item's
                    ' checksum above.
                    If Not lerDados.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = lerDados.Item("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
                ' A BO is added only after all of its columns map, so an error partway through a
                ' row never leaves a half-filled entry in the list.
                ListaContaAPagarDeNotaEntrada.Add(itemContaAPagarDeNotaEntrada)
            End While
        Catch ex As Exception
            ' Any error discards the partly built list and goes on to the caller once Finally has
            ' closed the reader.
            Throw ex
        Finally
            ' Closes the reader on every path. The Nothing check covers _consultar throwing before
            ' it returned a reader.
            If Not lerDados Is Nothing Then lerDados.Close()
        End Try

        Return ListaContaAPagarDeNotaEntrada
    End Function

#End Region

End Class
