' Reads items and check results for outbound invoices through data-access objects obtained from
' FabricaDeDados, turning DbDataReader rows into business or value objects in which DBNull becomes
' 0, an empty string, False or Date.MinValue. The Friend routines never open or close the
' connection themselves; they pass Me.BDados straight to the DAL, so the caller must already have
' opened it. The public methods do that: they open BDados, delegate to an underscore-prefixed
' routine and close the connection in Finally. Every reader-based routine closes its reader in
' Finally. Only the item query checks permission first.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBP

    '------------------------------------------------------------------------------------------------
    ' Métodos internal
    '------------------------------------------------------------------------------------------------
#Region "Métodos internal"


    '------------------------------------------------------------------------------------------------
    ' ItemNotaSaida Consultar
    '------------------------------------------------------------------------------------------------
    Friend Function _consultarItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdProduto As Integer) As List(Of ItemNotaSaidaBO)

        ' The DAL is obtained through its interface from the factory, so which implementation runs
        ' the query is decided by FabricaDeDados.
        Dim DALItemNotaSaida As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call was ever reached
        ' before trying to close the reader.
        Dim itemNotaSaidaDR As DbDataReader = Nothing

        ' The list is created before the Try, so a query with no rows returns an empty list rather
        ' than Nothing.
        Dim ListaItemNotaSaidaBO As New List(Of ItemNotaSaidaBO)

        Try
            ' The permission check runs before any query. On denial the exception passes through
            ' the Catch, and Finally finds the reader still Nothing.
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Two of the DAL arguments are fixed at 0 instead of coming from the caller, so this
            ' method cannot filter on them; what 0 means to the query is decided inside the DAL.
            itemNotaSaidaDR = DALItemNotaSaida._consultar(Me.BDados, CdPessoaUsuaria, CdTipoNF, 0, NoNota, CdProduto, 0)

            ' Each row becomes one new ItemNotaSaidaBO bound to the same BDados, and items are
            ' added in the order the reader returns them.
            While itemNotaSaidaDR.Read
                Dim itemNotaSaida As New ItemNotaSaidaBO(Me.BDados)

                With itemNotaSaida


                    ' Every column follows the same pattern: test for DBNull before CType, because
                    ' CType on DBNull throws InvalidCastException. Columns are looked up by name,
                    ' so if a column is missing from the DAL's result set the indexer throws and
                    ' the whole call fails.
                    If (Not itemNotaSaidaDR.Item("Cd_Abastecimento") Is DBNull.Value) Then
                        .CdAbastecimento = CType(itemNotaSaidaDR("Cd_Abastecimento"), Integer)
                    Else
                        .CdAbastecimento = 0
                    End If

                    ' The CFOP code is kept as text, and a null becomes an empty string rather
                    ' than "0".
                    If (Not itemNotaSaidaDR.Item("Cd_CfopItem") Is DBNull.Value) Then
                        .CdCfopItem = CType(itemNotaSaidaDR("Cd_CfopItem"), String)
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Cd_CompCFOP") Is DBNull.Value) Then
                        .CdCompCFOP = CType(itemNotaSaidaDR("Cd_CompCFOP"), String)
                    Else
                        .CdCompCFOP = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Cd_Kardex") Is DBNull.Value) Then
                        .CdKardex = CType(itemNotaSaidaDR("Cd_Kardex"), Integer)
                    Else
                        .CdKardex = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = CType(itemNotaSaidaDR("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = CType(itemNotaSaidaDR("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Cd_GrupoProdutoTef") Is DBNull.Value) Then
                        .CdGrupoProdutoTef = CType(itemNotaSaidaDR("Cd_GrupoProdutoTef"), Integer)
                    Else
                        .CdGrupoProdutoTef = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Cd_TipoNF") Is DBNull.Value) Then
                        .CdTipoNF = CType(itemNotaSaidaDR("Cd_TipoNF"), Integer)
                    Else
                        .CdTipoNF = 0
                    End If


                    ' A null flag becomes False, so callers cannot tell a null flag from one
                    ' stored as false.
                    If (Not itemNotaSaidaDR.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = CType(itemNotaSaidaDR("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If


                    If (Not itemNotaSaidaDR.Item("No_ChecksumPAF") Is DBNull.Value) Then
                        .NoChecksumPAF = CType(itemNotaSaidaDR("No_ChecksumPAF"), Integer)
                    Else
                        .NoChecksumPAF = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("No_CstPisCofins") Is DBNull.Value) Then
                        .NoCstPisCofins = CType(itemNotaSaidaDR("No_CstPisCofins"), Integer)
                    Else
                        .NoCstPisCofins = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("No_Item") Is DBNull.Value) Then
                        .NoItem = CType(itemNotaSaidaDR("No_Item"), Integer)
                    Else
                        .NoItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("No_NaturezaReceita") Is DBNull.Value) Then
                        .NoNaturezaReceita = CType(itemNotaSaidaDR("No_NaturezaReceita"), Integer)
                    Else
                        .NoNaturezaReceita = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("No_Nota") Is DBNull.Value) Then
                        .NoNota = CType(itemNotaSaidaDR("No_Nota"), Integer)
                    Else
                        .NoNota = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("No_SitTributaria") Is DBNull.Value) Then
                        .NoSitTributaria = CType(itemNotaSaidaDR("No_SitTributaria"), String)
                    Else
                        .NoSitTributaria = String.Empty
                    End If


                    If (Not itemNotaSaidaDR.Item("No_TribIcms") Is DBNull.Value) Then
                        .NoTribIcms = CType(itemNotaSaidaDR("No_TribIcms"), String)
                    Else
                        .NoTribIcms = String.Empty
                    End If


                    ' The quantity is a Decimal, and a null becomes 0. A null quantity and a real
                    ' zero quantity therefore look the same.
                    If (Not itemNotaSaidaDR.Item("Qt_Unidade") Is DBNull.Value) Then
                        .QtUnidade = CType(itemNotaSaidaDR("Qt_Unidade"), Decimal)
                    Else
                        .QtUnidade = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_AliquotaEstadual") Is DBNull.Value) Then
                        .TxAliquotaEstadual = CType(itemNotaSaidaDR("Tx_AliquotaEstadual"), Decimal)
                    Else
                        .TxAliquotaEstadual = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_AliquotaFederal") Is DBNull.Value) Then
                        .TxAliquotaFederal = CType(itemNotaSaidaDR("Tx_AliquotaFederal"), Decimal)
                    Else
                        .TxAliquotaFederal = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_AliquotaMunicipal") Is DBNull.Value) Then
                        .TxAliquotaMunicipal = CType(itemNotaSaidaDR("Tx_AliquotaMunicipal"), Decimal)
                    Else
                        .TxAliquotaMunicipal = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_BaseCalculo") Is DBNull.Value) Then
                        .TxBaseCalculo = CType(itemNotaSaidaDR("Tx_BaseCalculo"), Decimal)
                    Else
                        .TxBaseCalculo = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_Icms") Is DBNull.Value) Then
                        .TxIcms = CType(itemNotaSaidaDR("Tx_Icms"), Decimal)
                    Else
                        .TxIcms = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Tx_IPIItem") Is DBNull.Value) Then
                        .TxIPIItem = CType(itemNotaSaidaDR("Tx_IPIItem"), Decimal)
                    Else
                        .TxIPIItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_AcrescimoItem") Is DBNull.Value) Then
                        .VlAcrescimoItem = CType(itemNotaSaidaDR("Vl_AcrescimoItem"), Decimal)
                    Else
                        .VlAcrescimoItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value) Then
                        .VlBaseCalculoIcmsStAnterior = CType(itemNotaSaidaDR("Vl_BaseCalculoIcmsStAnterior"), Decimal)
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_BCCofins") Is DBNull.Value) Then
                        .VlBCCofins = CType(itemNotaSaidaDR("Vl_BCCofins"), Decimal)
                    Else
                        .VlBCCofins = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_BCIcmsItem") Is DBNull.Value) Then
                        .VlBCIcmsItem = CType(itemNotaSaidaDR("Vl_BCIcmsItem"), Decimal)
                    Else
                        .VlBCIcmsItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_BCIcmsSTItem") Is DBNull.Value) Then
                        .VlBCIcmsSTItem = CType(itemNotaSaidaDR("Vl_BCIcmsSTItem"), Decimal)
                    Else
                        .VlBCIcmsSTItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_BCPis") Is DBNull.Value) Then
                        .VlBCPis = CType(itemNotaSaidaDR("Vl_BCPis"), Decimal)
                    Else
                        .VlBCPis = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_DescontoItem") Is DBNull.Value) Then
                        .VlDescontoItem = CType(itemNotaSaidaDR("Vl_DescontoItem"), Decimal)
                    Else
                        .VlDescontoItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_IcmsItem") Is DBNull.Value) Then
                        .VlIcmsItem = CType(itemNotaSaidaDR("Vl_IcmsItem"), Decimal)
                    Else
                        .VlIcmsItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_IcmsStAnterior") Is DBNull.Value) Then
                        .VlIcmsStAnterior = CType(itemNotaSaidaDR("Vl_IcmsStAnterior"), Decimal)
                    Else
                        .VlIcmsStAnterior = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_IcmsSTItem") Is DBNull.Value) Then
                        .VlIcmsSTItem = CType(itemNotaSaidaDR("Vl_IcmsSTItem"), Decimal)
                    Else
                        .VlIcmsSTItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_IPIItem") Is DBNull.Value) Then
                        .VlIPIItem = CType(itemNotaSaidaDR("Vl_IPIItem"), Decimal)
                    Else
                        .VlIPIItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_OutrasDespesasItem") Is DBNull.Value) Then
                        .VlOutrasDespesasItem = CType(itemNotaSaidaDR("Vl_OutrasDespesasItem"), Decimal)
                    Else
                        .VlOutrasDespesasItem = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_UnitTabela") Is DBNull.Value) Then
                        .VlUnitTabela = CType(itemNotaSaidaDR("Vl_UnitTabela"), Decimal)
                    Else
                        .VlUnitTabela = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_UnitVenda") Is DBNull.Value) Then
                        .VlUnitVenda = CType(itemNotaSaidaDR("Vl_UnitVenda"), Decimal)
                    Else
                        .VlUnitVenda = 0
                    End If


                    If (Not itemNotaSaidaDR.Item("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = CType(itemNotaSaidaDR("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If


                    If (Not itemNotaSaidaDR.Item("Cd_Unidade") Is DBNull.Value) Then
                        .CdUnidade = CType(itemNotaSaidaDR("Cd_Unidade"), String)
                    Else
                        .CdUnidade = String.Empty
                    End If


                    If (Not itemNotaSaidaDR.Item("Ds_ClassificacaoFiscal") Is DBNull.Value) Then
                        .DsClassificacaoFiscal = CType(itemNotaSaidaDR("Ds_ClassificacaoFiscal"), String)
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("No_CstSaida") Is DBNull.Value) Then
                        .NoCstSaida = CType(itemNotaSaidaDR("No_CstSaida"), String)
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    ' This column and the other PIS/Cofins base, rate and value columns below are
                    ' stored as String, unlike the Decimal tax fields above. A null becomes an
                    ' empty string, not "0", so any code that parses these must handle "".
                    If (Not itemNotaSaidaDR.Item("Vl_BaseCalculoPIS") Is DBNull.Value) Then
                        .VlBaseCalculoPIS = CType(itemNotaSaidaDR("Vl_BaseCalculoPIS"), String)
                    Else
                        .VlBaseCalculoPIS = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Tx_AliquotaPIS") Is DBNull.Value) Then
                        .TxAliquotaPIS = CType(itemNotaSaidaDR("Tx_AliquotaPIS"), String)
                    Else
                        .TxAliquotaPIS = String.Empty
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_PIS") Is DBNull.Value) Then
                        .VlPIS = CType(itemNotaSaidaDR("Vl_PIS"), String)
                    Else
                        .VlPIS = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_BaseCalculoCofins") Is DBNull.Value) Then
                        .VlBaseCalculoCofins = CType(itemNotaSaidaDR("Vl_BaseCalculoCofins"), String)
                    Else
                        .VlBaseCalculoCofins = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Tx_AliquotaCofins") Is DBNull.Value) Then
                        .TxAliquotaCofins = CType(itemNotaSaidaDR("Tx_AliquotaCofins"), String)
                    Else
                        .TxAliquotaCofins = String.Empty
                    End If


                    If (Not itemNotaSaidaDR.Item("Vl_Cofins") Is DBNull.Value) Then
                        .VlCofins = CType(itemNotaSaidaDR("Vl_Cofins"), String)
                    Else
                        .VlCofins = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Ic_DestacarIcmsST") Is DBNull.Value) Then
                        .IcDestacarIcmsST = CType(itemNotaSaidaDR("Ic_DestacarIcmsST"), Boolean)
                    Else
                        .IcDestacarIcmsST = False
                    End If

                    If (Not itemNotaSaidaDR.Item("No_Tipo") Is DBNull.Value) Then
                        .NoTipo = CType(itemNotaSaidaDR("No_Tipo"), Integer)
                    Else
                        .NoTipo = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Ds_Observacao") Is DBNull.Value) Then
                        .DsObservacao = CType(itemNotaSaidaDR("Ds_Observacao"), String)
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If (Not itemNotaSaidaDR.Item("Ic_FazerEntrega") Is DBNull.Value) Then
                        .IcFazerEntrega = CType(itemNotaSaidaDR("Ic_FazerEntrega"), Boolean)
                    Else
                        .IcFazerEntrega = False
                    End If

                    If (Not itemNotaSaidaDR.Item("Ic_ParaViagem") Is DBNull.Value) Then
                        .IcParaViagem = CType(itemNotaSaidaDR("Ic_ParaViagem"), Boolean)
                    Else
                        .IcParaViagem = False
                    End If


                    ' Null dates become Date.MinValue, which callers must treat as "no date" and
                    ' not as a real emission date.
                    If (Not itemNotaSaidaDR.Item("Dt_Emissao") Is DBNull.Value) Then
                        .DtEmissao = CType(itemNotaSaidaDR("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Date.MinValue
                    End If

                    If (Not itemNotaSaidaDR.Item("Dt_Vencimento") Is DBNull.Value) Then
                        .DtVencimento = CType(itemNotaSaidaDR("Dt_Vencimento"), Date)
                    Else
                        .DtVencimento = Date.MinValue
                    End If


                    ' The emission time is read as separate text from Dt_Emissao, and a null
                    ' becomes an empty string.
                    If (Not itemNotaSaidaDR.Item("Hr_Emissao") Is DBNull.Value) Then
                        .HrEmissao = CType(itemNotaSaidaDR("Hr_Emissao"), String)
                    Else
                        .HrEmissao = String.Empty
                    End If


                    ' Unlike the other text columns, a null here becomes "0" through CType(0,
                    ' String), so consumers see "0" instead of an empty string.
                    If (Not itemNotaSaidaDR.Item("No_AndamentoEntrega") Is DBNull.Value) Then
                        .NoAndamentoEntrega = CType(itemNotaSaidaDR("No_AndamentoEntrega"), String)
                    Else
                        .NoAndamentoEntrega = CType(0, String)
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_Frete") Is DBNull.Value) Then
                        .VlFrete = CType(itemNotaSaidaDR("Vl_Frete"), Decimal)
                    Else
                        .VlFrete = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_Entrega") Is DBNull.Value) Then
                        .VlEntrega = CType(itemNotaSaidaDR("Vl_Entrega"), Decimal)
                    Else
                        .VlEntrega = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_TotalItem") Is DBNull.Value) Then
                        .VlTotalItem = CType(itemNotaSaidaDR("Vl_TotalItem"), Decimal)
                    Else
                        .VlTotalItem = 0
                    End If


                    ' Integer column; a null becomes 0.
                    If (Not itemNotaSaidaDR.Item("No_SenhaChamadaCliente") Is DBNull.Value) Then
                        .NoSenhaChamadaCliente = CType(itemNotaSaidaDR("No_SenhaChamadaCliente"), Integer)
                    Else
                        .NoSenhaChamadaCliente = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("Vl_Comissao") Is DBNull.Value) Then
                        .VlComissao = CType(itemNotaSaidaDR("Vl_Comissao"), Decimal)
                    Else
                        .VlComissao = 0
                    End If

                    ' This field and No_NotaFaturamento below each default to 0 on their own, so
                    ' one can be 0 while the other holds a value.
                    If (Not itemNotaSaidaDR.Item("Cd_TipoNFFaturamento") Is DBNull.Value) Then
                        .CdTipoNFFaturamento = CType(itemNotaSaidaDR("Cd_TipoNFFaturamento"), Integer)
                    Else
                        .CdTipoNFFaturamento = 0
                    End If

                    If (Not itemNotaSaidaDR.Item("No_NotaFaturamento") Is DBNull.Value) Then
                        .NoNotaFaturamento = CType(itemNotaSaidaDR("No_NotaFaturamento"), Integer)
                    Else
                        .NoNotaFaturamento = 0
                    End If

                End With

                ' The item is added only after every field has been set. A cast failure on any
                ' column aborts the whole call, and the partly built list is discarded.
                ListaItemNotaSaidaBO.Add(itemNotaSaida)

            End While

        Catch ex As Exception
            ' Rethrows to the caller. The Finally block below still runs, so the reader is closed
            ' even when mapping fails partway through the rows.
            Throw ex

        Finally
            ' The reader is still Nothing when the permission check or the DAL call threw, so it
            ' is closed only when it was actually opened.
            If Not itemNotaSaidaDR Is Nothing Then
                itemNotaSaidaDR.Close()
            End If
        End Try

        ' Holds one item per row returned; the list is empty when no row matched.
        Return ListaItemNotaSaidaBO

    End Function


    ''' <summary>
    ''' método para verificar se o valor do recebimento é diferente do valor da nota fiscal
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _verificaSeValorDoRecebimentoComValorDaNotaFiscal(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As NotaSaidaRecebimentoVO

        ' The note-level DAL runs the check query; this method only copies the result and makes no
        ' comparison itself.
        Dim dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        ' Stays Nothing when the query returns no row, so callers must test for Nothing before
        ' reading the totals.
        Dim _NotaSaidaRecebimentoVO As NotaSaidaRecebimentoVO = Nothing

        Try
            dr = dal._verificaSeValorDoRecebimentoComValorDaNotaFiscal(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Only the first row is read; any further rows are ignored.
            If dr.Read Then

                ' The object is filled in a temporary variable and assigned to the result only
                ' after all three fields are set.
                Dim _NotaSaidaRecebimentoVOTemp = New NotaSaidaRecebimentoVO

                With _NotaSaidaRecebimentoVOTemp
                    If Not dr.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = 0
                    End If
                    ' The note's net total and the receipt total are returned side by side for the
                    ' caller or the query to compare. Example: a row with 100.00 net and a null
                    ' receipt total yields VlTotalLiquidoDaNota 100 and VlTotalDoRecebimento 0.
                    If Not dr.Item("Vl_TotalLiquidoDaNota") Is DBNull.Value Then
                        .VlTotalLiquidoDaNota = CType(dr("Vl_TotalLiquidoDaNota"), Decimal)
                    Else
                        .VlTotalLiquidoDaNota = 0
                    End If
                    If Not dr.Item("Vl_TotalDoRecebimento") Is DBNull.Value Then
                        .VlTotalDoRecebimento = CType(dr("Vl_TotalDoRecebimento"), Decimal)
                    Else
                        .VlTotalDoRecebimento = 0
                    End If
                End With
                _NotaSaidaRecebimentoVO = _NotaSaidaRecebimentoVOTemp
            End If

        Catch ex As Exception
            ' Rethrown after Finally closes the reader, so the connection's reader is not left
            ' open.
            Throw ex

        Finally
            ' The reader can be Nothing if the DAL call itself threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Nothing when no row came back; otherwise the first row's values.
        Return _NotaSaidaRecebimentoVO

    End Function

    ''' <summary>
    ''' Método que verifica se Caixa do recebimento é diferente do Caixa da nota de saída
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As NotaSaidaRecebimentoVO

        Dim dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        ' Declared without an initializer. A VB local of reference type starts as Nothing, so a
        ' query with no row returns Nothing, as in the method above.
        Dim _NotaSaidaRecebimentoVO As NotaSaidaRecebimentoVO

        Try
            dr = dal._VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Only the first returned row is used.
            If dr.Read Then

                Dim _NotaSaidaRecebimentoVOTemp = New NotaSaidaRecebimentoVO

                With _NotaSaidaRecebimentoVOTemp
                    If Not dr.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = 0
                    End If
                    ' A null cashier code becomes 0 for both the invoice cashier and the receipt
                    ' cashier, so a missing cashier cannot be told apart from a cashier coded 0.
                    If Not dr.Item("Cd_CaixaNotaSaida") Is DBNull.Value Then
                        .CdCaixaNotaSaida = CType(dr("Cd_CaixaNotaSaida"), Integer)
                    Else
                        .CdCaixaNotaSaida = 0
                    End If
                    If Not dr.Item("Cd_CaixaRecebimento") Is DBNull.Value Then
                        .CdCaixaRecebimento = CType(dr("Cd_CaixaRecebimento"), Integer)
                    Else
                        .CdCaixaRecebimento = 0
                    End If
                End With
                ' Assigned only after both cashier codes and the note number are filled.
                _NotaSaidaRecebimentoVO = _NotaSaidaRecebimentoVOTemp
            End If

        Catch ex As Exception
            Throw ex

        Finally
            If Not dr Is Nothing Then
                ' Closed in every path, including when mapping a column throws.
                dr.Close()
            End If
        End Try

        ' Nothing when the query found no row; otherwise the note number and the two cashier codes
        ' from the first row.
        Return _NotaSaidaRecebimentoVO

    End Function


    ''' <summary>
    ''' método que verifica se existe uma venda de abastecimento sem o código do abastecimento
    ''' no item da nota de saída(Entrada>Venda de Abastecimento)
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As NotaSaidaProdutoVO

        Dim dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        ' Left as Nothing when no row is read, so the returned Nothing means the query reported no
        ' such item.
        Dim _NotaSaidaProdutoVO As NotaSaidaProdutoVO
        Try
            ' The DAL query decides which item lines qualify; this method only maps the first
            ' result row.
            dr = dal._VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            ' Only the first offending item is reported, even if the query returns several.
            If dr.Read Then

                Dim _NotaSaidaProdutoVOTemp = New NotaSaidaProdutoVO

                With _NotaSaidaProdutoVOTemp
                    If Not dr.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = 0
                    End If

                    If Not dr.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = 0
                    End If
                    ' Product code and item number together point to the item line the query
                    ' returned; nulls become 0.
                    If Not dr.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CType(dr("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If
                    If Not dr.Item("No_Item") Is DBNull.Value Then
                        .NoItem = CType(dr("No_Item"), Integer)
                    Else
                        .NoItem = 0
                    End If
                End With
                ' Set only when a row was read; otherwise the result stays Nothing.
                _NotaSaidaProdutoVO = _NotaSaidaProdutoVOTemp
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                ' Closed in Finally, so a failed cast does not leave the reader open.
                dr.Close()
            End If
        End Try

        ' Nothing when no row came back; otherwise the note, product and item of the first row.
        Return _NotaSaidaProdutoVO

    End Function

    ''' <summary>
    ''' Método para verificar se o caixa é diferente da nota de saída
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdCaixa"></param>
    ''' <param name="DsSerieComputado"></param>
    ''' <param name="NmComputador"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _validacaoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DsSerieComputado As String, ByVal NmComputador As String) As String

        Dim dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        ' Accumulates every divergence text and stays empty when none is found.
        Dim DsDivergencia As String = String.Empty

        Try

            dr = dal._validacaoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa, DsSerieComputado, NmComputador)

            ' Guards against the DAL returning no reader; in that case the empty string is
            ' returned.
            If Not dr Is Nothing Then
                ' Unlike the single-row checks above, every row is consumed here.
                While dr.Read
                    If Not dr.Item("Ds_Divergencia") Is DBNull.Value Then
                        ' Each non-null divergence is appended after a comma, so a non-empty
                        ' result always begins with ",". Example: rows "A", null, "B" give ",A,B".
                        ' Callers that split on commas get an empty first element.
                        DsDivergencia = DsDivergencia + "," + CType(dr("Ds_Divergencia").ToString, String)
                    End If
                End While

            End If

        Catch ex As Exception
            Throw ex

        Finally
            If Not dr Is Nothing Then
                ' Closed even when the read loop throws.
                dr.Close()
            End If

        End Try

        ' An empty string means no row carried a divergence value.
        Return DsDivergencia
    End Function

    ''' <summary>
    ''' Passes straight through to the item DAL with no Try or reader handling, so BDados must
    ''' already be open and any DAL exception reaches the caller unchanged.
    ''' </summary>
    Friend Function _consultarQtVendaPendenteProduto(ByVal CdPessoaUsuaria As Integer, CdCliente As Integer, CdProduto As Integer, IdEmpenho As String) As Decimal

        Dim dal As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
        ' The Decimal quantity comes entirely from the DAL; this layer neither adjusts it nor
        ' checks permission.
        Return dal._consultarQtVendaPendenteProduto(Me.BDados, CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho)

    End Function

    ''' <summary>
    ''' A direct pass-through like the one above, but through the note-level DAL. The caller must
    ''' have opened the connection.
    ''' </summary>
    Friend Function _consultarQtVendidaPorCentroDeCusto(ByVal CdPessoaUsuaria As Integer, CdCliente As Integer, CdCentroDeCustoCliente As Integer, CdProduto As Integer) As Decimal

        Dim dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ' The result is returned as the DAL computed it for the given client, cost centre and
        ' product.
        Return dal._consultarQtVendidaPorCentroDeCusto(Me.BDados, CdPessoaUsuaria, CdCliente, CdCentroDeCustoCliente, CdProduto)

    End Function


    ''' <summary>
    ''' Método que verifca se a transação está sem o recebimento
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProgramaFidelidadeAdministradora"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _verificarTransacaoBeBlueEstaSemRecebimento(ByVal CdPessoaUsuaria As Integer, CdProgramaFidelidadeAdministradora As Integer, CdTipoNF As Integer, NoNota As Integer) As String

        ' The empty list is replaced by whatever the fidelity BP returns.
        Dim ListaResgateFidelidadeAdministradoraBO = New List(Of ResgateFidelidadeAdministradoraBO)
        ' Stays empty when no pending transaction is found, so an empty result means nothing is
        ' missing a receipt.
        Dim MensagemRetorno As String = String.Empty

        Try

            ' The lookup is delegated to the fidelity business object through the same user,
            ' program, note type and note number. Each returned entry is one transaction still in
            ' progress.
            ListaResgateFidelidadeAdministradoraBO = _ResgateFidelidadeAdministradoraBP()._consultarTransacaoBeBlueEmAndamento(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdTipoNF, NoNota)

            ' One message fragment is built for every transaction returned.
            For Each resgateFidelidade As ResgateFidelidadeAdministradoraBO In ListaResgateFidelidadeAdministradoraBO
                ' The first entry gets the longer prefix and later entries are joined with " , ".
                ' Example: transactions X and Y on note 5 give " ResgateFidelidadeAdministradora
                ' => recebimento em CashBackBeBlue : X ,Nota : 5 está sem o recebimento ,
                ' CashBackBeBlue : Y ,Nota : 5 está sem o recebimento".
                If MensagemRetorno = String.Empty Then
                    MensagemRetorno = " ResgateFidelidadeAdministradora => recebimento em CashBackBeBlue : " + resgateFidelidade.DsIdentificacaoVenda + " ,Nota : " + NoNota.ToString + " está sem o recebimento"
                Else
                    MensagemRetorno = MensagemRetorno + " , CashBackBeBlue : " + resgateFidelidade.DsIdentificacaoVenda + " ,Nota : " + NoNota.ToString + " está sem o recebimento"
                End If
            Next

        Catch ex As Exception
            ' Errors from the fidelity lookup are rethrown unchanged. There is no reader to close
            ' here.
            Throw ex
        End Try

        ' One combined message covering all pending transactions, or an empty string when there
        ' are none.
        Return MensagemRetorno

    End Function

#End Region

    '--------------------------------------------------------------------------------------------------
    'Métodos Públicos
    '--------------------------------------------------------------------------------------------------
#Region "Métodos Públicos"

    '------------------------------------------------------------------------------------------------
    ' RecebimentoNotaSaida SalvarRecebimentoNotaSaida
    '------------------------------------------------------------------------------------------------
    Public Function SalvarRecebimentoNotaSaida(ByVal RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO) As RecebimentoNotaSaidaBO

        Try
            ' Opens the connection that the underscore routine relies on, since the Friend
            ' routines never open it themselves.
            Me.BDados.AbrirConexao()
            ' The Return sits inside the Try. Finally still closes the connection after the result
            ' is computed and before the caller receives it.
            Return _salvarRecebimentoNotaSaida(RecebimentoNotaSaidaBO)

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so each public call leaves BDados closed.
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' This overload passes NoRecebimento to the internal routine to target a specific receipt of
    ''' the note.
    ''' </summary>
    Public Sub ExcluirRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoRecebimento As Integer)

        Try
            ' The connection is opened only for the length of this one delete call.
            Me.BDados.AbrirConexao()
            _excluirRecebimentoNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closed even when the delete throws.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' This overload has no receipt number; it calls the three-argument internal routine, which
    ''' decides which receipts are affected.
    ''' </summary>
    Public Sub ExcluirRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)

        Try
            ' Same open, delegate and close sequence as the overload above.
            Me.BDados.AbrirConexao()
            _excluirRecebimentoNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in all paths, matching the other public methods.
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

End Class
