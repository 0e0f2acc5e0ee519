' Lists fiscal notes and creates or updates NFC-e sale notes with their items, all over the shared
' BDados connection. ConsultarNfe reads rows through the DAL reader and maps each one into an
' NfeVO. IncluirNotaSaida first checks the customer requirement on a plain connection. It then
' does every write inside a new TransactionScope, which is completed only after all items, the
' totals and the final state check pass. Both methods open BDados at the start and close it in
' Finally, so the caller always gets the connection back closed, on success or on error.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO
Imports BriviLio.Valor.Comum.Enumerador


Partial Public Class NotaSaidaBP

    ''' <summary>
    ''' Returns one NfeVO per row that the DAL query yields. The list is empty, never Nothing, when
    ''' no row matches.
    ''' </summary>
    Public Function ConsultarNfe(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As DateTime = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoStatusNFe As Integer = -1, Optional NmPessoa As String = "", Optional CdCaixa As Integer = 0, Optional IcNotaFiscalFeitaOffLine As Boolean = False, Optional DsSerieHD As String = "", Optional NmComputador As String = "") As List(Of NfeVO)

        ' The DAL comes from the factory and runs its query on this object's BDados, which must be
        ' opened first.
        Dim _dao As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' Starts as Nothing so the Finally block can tell whether the reader was ever obtained.
        Dim _consulta As DbDataReader = Nothing
        Dim _listaNotas As New List(Of NfeVO)

        Try
            Me.BDados.AbrirConexao()

            ' The permission check runs after the connection is opened, so a refusal still passes
            ' through Finally and closes it.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Every filter goes to the DAL unchanged; how the defaults 0, empty string, Nothing
            ' and -1 narrow the query is decided there.
            _consulta = _dao._consultarNfe(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, NoStatusNFe, NmPessoa, CdCaixa, IcNotaFiscalFeitaOffLine, DsSerieHD, NmComputador)

            While (_consulta.Read())
                Dim _ValorN As New NfeVO

                With _ValorN
                    ' Each column follows the same rule: DBNull becomes a neutral default (empty
                    ' string, 0, 0D or Nothing), so the VO never holds DBNull.
                    If _consulta("Ds_TipoOperacao") IsNot DBNull.Value Then
                        .DsTipoOperacao = CType(_consulta("Ds_TipoOperacao"), String)
                    Else
                        .DsTipoOperacao = String.Empty
                    End If
                    If _consulta("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(_consulta("No_Nota"), Int32)
                    Else
                        .NoNota = 0
                    End If
                    If _consulta("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(_consulta("Cd_TipoNF"), Int32)
                    Else
                        .CdTipoNF = 0
                    End If
                    If _consulta("No_StatusNFe") IsNot DBNull.Value Then
                        .NoStatusNFe = CType(_consulta("No_StatusNFe"), Int32)
                    Else
                        .NoStatusNFe = 0
                    End If
                    If _consulta("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CType(_consulta("Dt_Emissao"), Date)
                    Else
                        ' Nothing assigned to a Date gives DateTime.MinValue, not a null.
                        .DtEmissao = Nothing
                    End If
                    If _consulta("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(_consulta("Cd_ContaAReceber"), Int32)
                    Else
                        .CdContaAReceber = 0
                    End If
                    If _consulta("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = CType(_consulta("Vl_Total"), Decimal)
                    Else
                        .VlTotal = 0D
                    End If
                    If _consulta("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CType(_consulta("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If _consulta("Cd_Fornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = CType(_consulta("Cd_Fornecedor"), Int32)
                    Else
                        .CdFornecedor = 0
                    End If
                    If _consulta("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CType(_consulta("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If _consulta("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = CType(_consulta("Ds_ChaveNfe"), String)
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If _consulta("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then
                        .DsChaveNfeOrigem = CType(_consulta("Ds_ChaveNfeOrigem"), String)
                    Else
                        .DsChaveNfeOrigem = String.Empty
                    End If
                    If _consulta("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = CType(_consulta("Ds_MotivoRejeicao"), String)
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    ' These two columns carry the machine identity that IncluirNotaSaida stores on
                    ' each note it writes.
                    If _consulta("Ds_SerieComputador") IsNot DBNull.Value Then
                        .DsSerieComputador = CType(_consulta("Ds_SerieComputador"), String)
                    Else
                        .DsSerieComputador = String.Empty
                    End If
                    If _consulta("Nm_Computador") IsNot DBNull.Value Then
                        .NmComputador = CType(_consulta("Nm_Computador"), String)
                    Else
                        .NmComputador = String.Empty
                    End If

                End With

                _listaNotas.Add(_ValorN)
            End While

        Catch ex As Exception

            ' Any error, including the permission refusal, is rethrown to the caller after Finally
            ' has run.
            Throw ex

        Finally
            ' The connection is closed first, then the reader if one was obtained.
            Me.BDados.FecharConexao()
            If _consulta IsNot Nothing Then
                _consulta.Close()
            End If

        End Try

        Return _listaNotas
    End Function

    ''' <summary>
    ''' Returns the note number: the one created by _incluir when NoNota is 0 or when the existing
    ''' note has no number, otherwise the NoNota passed in. The -1 defaults of IcFazerEntrega and
    ''' IcParaViagem mean "leave as is".
    ''' </summary>
    Public Function IncluirNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdFuncionario As Integer, ByVal CdClienteNFCe As Integer, ByVal CdVeiculoNFCe As String, ByVal NoKmNFCe As Integer, IdEmpenho As String, ByVal ListItemVendaVO As List(Of ItemVendaVO), ByVal VlTotalDaVenda As Decimal, ByVal NmMotorista As String, ByVal NoRequisicao As Integer, ByVal DsObservacaoNFCe As String, ByVal CdTipoVenda As Int32, ByVal NoNota As Integer, ByVal CdVendedor As Integer, Optional IcFazerEntrega As Integer = -1, Optional VlEntrega As Decimal = 0D, Optional IcParaViagem As Integer = -1, Optional NoAndamentoEntrega As Integer = 0) As Integer

        ' The BO shares BDados, so its reads and writes run on the same connection that is
        ' reopened inside the transaction scope.
        Dim _NotaSaidaBO As New NotaSaidaBO(Me.BDados)
        Dim _CdTipoNF As Int32
        Dim DsGTIN As String
        Try
            ' This first opening serves only the customer-identification check, which reads the
            ' user company's UF.
            Me.BDados.AbrirConexao()


            ' UF code 14 selects the threshold constant named for Minas Gerais; any other code
            ' uses the other-states constant. The comparison is strict: a total equal to the
            ' threshold passes without a client, one cent above it throws when CdClienteNFCe is 0.
            If Contexto.EmpresaUsuariaBO._obterPessoa(False).CdUF = 14 Then
                If VlTotalDaVenda > BriviLio.Valor.Comum.Constante.VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais Then
                    If CdClienteNFCe = 0 Then
                        Throw New Exception("É obrigatório informar o Cliente se o total da venda for maior que R$ " & Format(BriviLio.Valor.Comum.Constante.VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais, "##0.00"))
                    End If
                End If
            Else
                If VlTotalDaVenda > BriviLio.Valor.Comum.Constante.VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados Then
                    If CdClienteNFCe = 0 Then
                        Throw New Exception("É obrigatório informar o Cliente se o total da venda for maior que R$ " & Format(BriviLio.Valor.Comum.Constante.VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados, "##0.00"))
                    End If
                End If
            End If

            ' Closed here so that the next opening happens inside the transaction scope below.
            Me.BDados.FecharConexao()

            ' RequiresNew makes this a separate transaction from any ambient one the caller holds.
            ' Leaving the Using block without Complete, which is what happens on any exception,
            ' rolls back all writes made in it.
            Using _trans As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' A vehicle plate, when given, is saved in upper case before the credit check that
                ' uses it.
                If Not CdVeiculoNFCe = String.Empty Then
                    _salvarVeiculo(CdPessoaUsuaria, CdVeiculoNFCe.ToUpper, CdClienteNFCe, CdTipoVenda)
                End If

                ' A credit sale needs both a client and a vehicle. With both, _verificarCredito
                ' checks VlTotalDaVenda against that pair. Otherwise a missing client is reported
                ' before a missing vehicle.
                If CdTipoVenda = TipoVenda.Crédito Then

                    If Not CdVeiculoNFCe = String.Empty AndAlso Not CdClienteNFCe = 0 Then
                        _verificarCredito(CdPessoaUsuaria, CdVeiculoNFCe, CdClienteNFCe, VlTotalDaVenda)
                    Else
                        If CdClienteNFCe = 0 Then
                            Throw New Exception("Quando o tipo venda e a Credito com placa e obrigatório informar o Cliente")
                        End If
                        If CdVeiculoNFCe = String.Empty Then
                            Throw New Exception("Quando o tipo venda e a Credito com placa e obrigatório informar o Veiculo")
                        End If

                    End If

                End If

                ' An existing note must still be in an editable state before anything is written.
                ' The same check runs again after the items.
                If Not NoNota <= 0 Then
                    If Not Me._verificaSePodeIncluirItemNaNota(CdPessoaUsuaria, 104, NoNota) Then
                        Throw New Exception("Para incluir o item na NFCe a condição é No_AndamentoVenda = 0 Ou 1 ,o No_StatusNFe = 0 e Ds_XML Is NULL")
                    End If
                End If

                With _NotaSaidaBO
                    Dim _PessoaBO As PessoaBO
                    _PessoaBO = New PessoaBO(Me.BDados)
                    Dim CNPJCPF As String

                    ' For a given client, the document number must be non-empty once formatting
                    ' marks are stripped, and the client's city and UF must resolve. Any failure
                    ' aborts the sale.
                    If CdClienteNFCe <> 0 Then
                        _PessoaBO.CdPessoa = CdClienteNFCe
                        _PessoaBO._consultar()

                        If _PessoaBO Is Nothing Then
                            Throw New Exception("Não foi possivel obter a Pessoa Destinataria na Nota de Saida")

                        End If

                        CNPJCPF = ValidarCampo.RetirarMarcadores(_PessoaBO.CdCgcCpf)

                        If CNPJCPF = String.Empty Then
                            Throw New Exception("Não foi possivel obter a Pessoa Destinataria na Nota de Saida")
                        End If

                        Dim _uFBO As UFBO

                        Dim _CidadeBO As CidadeBO = _PessoaBO._obterCidade(False)
                        If _CidadeBO Is Nothing Then
                            Throw New Exception("Não foi possivel obter a Cidade da Pessoa Destinataria na Nota de Saida")
                        End If

                        _uFBO = _CidadeBO._obterUF(False)
                        If _uFBO Is Nothing Then
                            Throw New Exception("Não foi possivel obter a UF da Pessoa Destinataria na Nota de Saida")
                        End If
                    End If

                    ' The key fields go in first so that _consultar can load an existing note. The
                    ' assignments below then overwrite only the fields they set, and the rest keep
                    ' their stored values.
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdTipoNF = TipoNF.NFC_e
                    .NoNota = NoNota
                    If NoNota > 0 Then
                        ._consultar()
                    End If
                    .CdVendedor = CdFuncionario
                    .CdTipoVenda = CdTipoVenda
                    .CdPessoa = CdClienteNFCe 'passar o cliente
                    .CdVeiculo = CdVeiculoNFCe
                    .NoKm = NoKmNFCe
                    .NmMotorista = NmMotorista
                    .NoRequisicao = NoRequisicao
                    If Not IdEmpenho = String.Empty Then
                        .IdEmpenho = IdEmpenho
                    End If
                    .CdCaixa = CdCaixa
                    ' The seller ends up as CdVendedor when it is non-zero, otherwise as the
                    ' funcionário from the Contexto.
                    If Not CdVendedor = 0 Then
                        .CdVendedor = CdVendedor
                    Else
                        .CdVendedor = Contexto.CdFuncionario
                    End If
                    ' -1 leaves the flag untouched, so an existing note keeps its stored value.
                    ' Any other number goes through CBool: 0 gives False and every non-zero value
                    ' gives True.
                    If Not IcFazerEntrega = -1 Then
                        .IcFazerEntrega = CBool(IcFazerEntrega)
                    End If
                    ' For UF code 10 the delivery amount is stored as freight (VlFrete). For every
                    ' other UF it is stored as VlEntrega.
                    If Contexto.EmpresaUsuariaBO._obterPessoa(False).CdUF = 10 Then
                        .VlFrete = VlEntrega
                    Else
                        .VlEntrega = VlEntrega
                    End If

                    If Not IcParaViagem = -1 Then
                        .IcParaViagem = CBool(IcParaViagem)
                    End If
                    .NoAndamentoEntrega = NoAndamentoEntrega
                    .NoAndamentoVenda = Enumerador.NoAndamentoVenda.Vendendo

                    ' The header CFOP is a single space; each item receives its own CFOP from its
                    ' product further down.
                    .CdCfop = " "

                    ' The note type is captured once and used for item numbering and for
                    ' totalizing.
                    _CdTipoNF = .CdTipoNF

                    .CdOperacao = 10
                    ' The emission date is set four minutes ahead of the clock. The time goes
                    ' separately as a long time string taken from the unshifted clock.
                    .dtEmissao = Now.AddMinutes(4)

                    .HrEmissao = Now.ToLongTimeString
                    'colocar a ultima parcela
                    If .CdTipoVenda = TipoVenda.Crédito Then
                        ._verificarFaturamentoEVencimento()
                    Else
                        .DtVencimento = Date.Parse(CStr(Now.Date))
                        .DtFaturamento = Date.Parse(CStr(Now.Date))
                    End If

                    ' The disk C serial and the machine name identify the register. ConsultarNfe
                    ' reads these back and can filter on them.
                    .DsSerieComputador = Computador.ObterNumeroDoSerieHd("C")
                    .NmComputador = My.Computer.Name
                    .NmObservacao = DsObservacaoNFCe

                    ' A zero number means a new note, and _incluir returns the number that every
                    ' item below uses. Otherwise the loaded note is updated with _alterar.
                    If .NoNota = 0 Then
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                        NoNota = ._incluir()


                        ' For new notes only, the coupon is opened on the external device
                        ' interface under the new note number, when the parameter enables that
                        ' interface.
                        If Contexto.ParametroBO.IcUtilizaGatecash Then
                            Dim CupomAberto As Integer

                            CupomAberto = InterfaceGunnebo.GATECASH_AbreCupom(NoNota)
                        End If
                    Else
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                        ._alterar()

                    End If

                End With

                DsGTIN = String.Empty

                ' With a Nothing list the note header is still committed, but no items are added,
                ' no totals are computed and the final state check is skipped.
                If Not ListItemVendaVO Is Nothing Then
                    For Each _itemVenda As ItemVendaVO In ListItemVendaVO

                        Dim _ItemNotaSaidaBO As New ItemNotaSaidaBO(Me.BDados)

                        With _ItemNotaSaidaBO
                            .CdPessoaUsuaria = _itemVenda.CdPessoaUsuaria
                            .CdTipoNF = _itemVenda.CdTipoNF
                            .NoNota = NoNota
                            ' The next item number is obtained for this note using the note's
                            ' type, not the type carried by the item.
                            .NoItem = _ItemNotaSaidaBP()._obterNoItemNotaSaida(_itemVenda.CdPessoaUsuaria, NoNota, _CdTipoNF)
                            .CdOperacao = Operacao.Venda
                            .CdProduto = _itemVenda.CdProduto
                            ' ObterProdutoBO resolves the product from the CdProduto set just
                            ' above, so CdProduto must be assigned before any of these lookups.
                            .DsClassificacaoFiscal = _ItemNotaSaidaBO.ObterProdutoBO(False).DsClassificacaoFiscal
                            .CdCfopItem = _ItemNotaSaidaBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCFOPVendaEstadual
                            .CdUnidade = _ItemNotaSaidaBO.ObterProdutoBO(False).CdUnidade
                            .QtUnidade = _itemVenda.QtUnidade
                            .VlUnitVenda = _itemVenda.VlUnitVenda
                            .CdAbastecimento = _itemVenda.CdAbastecimento
                            ' An item tied to an abastecimento takes its table price from that
                            ' abastecimento; any other item takes the product's current price. The
                            ' table price is used later to report discounts.
                            If Not _itemVenda.CdAbastecimento <= 0 Then
                                .VlUnitTabela = _AbastecimentoBP()._obterVlUnitTabelaNoAbastecimento(.CdPessoaUsuaria, .CdAbastecimento)
                            Else
                                .VlUnitTabela = _ProdutoBP()._obterPrecoDoProduto(_itemVenda.CdPessoaUsuaria, _itemVenda.CdProduto)
                            End If


                            ' Under Lucro Presumido a "0" is prefixed to the product code, so a
                            ' stored "00" becomes "000". Other regimes use the stored code as it
                            ' is.
                            If Contexto.EmpresaUsuariaBO.NoTipoTributacaoFederal = TipoTributacaoFederal.LucroPresumido Then
                                .NoSitTributaria = "0" & _ItemNotaSaidaBO.ObterProdutoBO(False).NoSitTributaria
                            Else
                                .NoSitTributaria = _ItemNotaSaidaBO.ObterProdutoBO(False).NoSitTributaria
                            End If


                            .NoTribIcms = _ItemNotaSaidaBO.ObterProdutoBO(False).NoTribIcms
                            ' ICMS is computed only for goods-type products whose code is "000" or
                            ' "020". Example: 2 × 10.005 = 20.01; 20.01 × 60% base = 12.006, which
                            ' rounds to 12.01; at 18% that gives 2.1618, which rounds to 2.16.
                            ' Both roundings use two decimals, away from zero.
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).NoTipo = TipoProduto.ProdutoMercadoria OrElse _ItemNotaSaidaBO.ObterProdutoBO(False).NoTipo = TipoProduto.ProdutoNaoVendavel Then
                                If .NoSitTributaria = "000" OrElse .NoSitTributaria = "020" Then
                                    'CalcularIcmsProdutoComReducaoBaseCalculo
                                    .TxIcms = CDec(_ItemNotaSaidaBO.ObterProdutoBO(False).TxIcms)
                                    .TxBaseCalculo = CDec(_ItemNotaSaidaBO.ObterProdutoBO(False).TxBaseCalculo)
                                    .VlBCIcmsItem = CDec(Math.Round(Math.Round(.QtUnidade * .VlUnitVenda, 2, MidpointRounding.AwayFromZero) * (_ItemNotaSaidaBO.ObterProdutoBO(False).TxBaseCalculo / 100), 2, MidpointRounding.AwayFromZero))
                                    .VlIcmsItem = Math.Round((.VlBCIcmsItem * .TxIcms) / 100, 2, MidpointRounding.AwayFromZero)
                                End If
                            End If
                            ' The earlier ICMS-ST values scale the per-unit base by quantity,
                            ' without rounding. For 3 units at a 4.00 base and an 18% rate, the
                            ' base is 12.00 and the tax 2.16.
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).IcDestacarIcmsST Then
                                .VlBaseCalculoIcmsStAnterior = .QtUnidade * _ItemNotaSaidaBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior
                                .VlIcmsStAnterior = ((.QtUnidade * _ItemNotaSaidaBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior) * _ItemNotaSaidaBO.ObterProdutoBO(False).TxIcmsStAnterior) / 100
                            End If

                            ' The item is inserted before the product checks below, and an
                            ' abastecimento is written off right after.
                            ._incluir()


                            If Not .CdAbastecimento <= 0 Then
                                _AbastecimentoBP()._baixarAbastecimento(.CdPessoaUsuaria, .CdAbastecimento)
                            End If

                            ' Each check from here down runs after the insert and the write-off. A
                            ' throw still undoes both, because the scope has not been completed.
                            ' An inactive product, an empty name, NCM or CFOP, a bad barcode, ANP
                            ' code, origin digit or CEST all abort the whole sale.
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).IcAtivo = False Then
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " não está ativo")
                            End If

                            If _ItemNotaSaidaBO.ObterProdutoBO(False).NmProduto = Nothing Then
                                Throw New Exception("O nome do produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está vazio")
                            End If
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).NmProduto.Trim = "" Then
                                Throw New Exception("O nome do produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está vazio")
                            End If
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).DsClassificacaoFiscal = Nothing Then
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem NCM no cadastro do produto")
                            End If
                            If _ItemNotaSaidaBO.ObterProdutoBO(False).DsClassificacaoFiscal.Trim = "" Then
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem NCM no cadastro do produto")
                            End If

                            If _ItemNotaSaidaBO.CdCfopItem = Nothing Then
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem CFOP")
                            End If

                            If _ItemNotaSaidaBO.CdCfopItem.Trim = "" Then
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem CFOP")
                            End If

                            ' A product flagged as having no GTIN gets "SEM GTIN". Otherwise the
                            ' barcode must exist and have 8, 12, 13 or 14 characters, so a
                            ' 10-character code throws.
                            DsGTIN = _ItemNotaSaidaBO.ObterGTIN(_ItemNotaSaidaBO.CdPessoaUsuaria, _ItemNotaSaidaBO.CdProduto)

                            If _ItemNotaSaidaBO.ObterProdutoBO(False).IcSemGTIN Then
                                DsGTIN = "SEM GTIN"
                            Else
                                If DsGTIN Is Nothing Then
                                    Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem código de barras")
                                Else
                                    If Not DsGTIN.Length = 8 AndAlso Not DsGTIN.Length = 12 AndAlso Not DsGTIN.Length = 13 AndAlso Not DsGTIN.Length = 14 Then
                                        Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está código de barras incorreto o tanho tem que 8,12,13 ou 14")
                                    End If
                                End If
                            End If

                            ' An ANP code of 0 is skipped. A non-zero code must have exactly 9
                            ' digits as an integer: 123456789 passes, and 12345678 throws.
                            Dim cdPROD_ANI As Integer = _ItemNotaSaidaBO.ObterProdutoBO(False).CdProdutoANP
                            If Not cdPROD_ANI = 0 Then
                                If Not cdPROD_ANI.ToString.Length = 9 Then
                                    Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem CdProdutoANP ou ele é Invalido ")
                                End If
                            End If

                            If _ItemNotaSaidaBO.NoSitTributaria Is Nothing Then
                                Throw New Exception("Não existe valor no campo NoSitTributaria da tabela ItemNotaSaida da Nota : " & NoNota.ToString)
                            End If

                            ' The first character is the origin digit. Only "0" through "8" are
                            ' accepted, so "9" or a letter throws.
                            Select Case _ItemNotaSaidaBO.NoSitTributaria.Substring(0, 1)
                                Case "0"
                                Case "1"
                                Case "2"
                                Case "3"
                                Case "4"
                                Case "5"
                                Case "6"
                                Case "7"
                                Case "8"
                                Case Else

                                    Throw New Exception("O tipo de origem invalido : " & _ItemNotaSaidaBO.NoSitTributaria.Substring(0, 1).ToString)
                            End Select


                            'verificando o CEST
                            Dim CdCest As String
                            ' Every item needs a CEST: a Nothing code throws, and so does one with
                            ' fewer than 7 characters after trimming.
                            CdCest = _ItemNotaSaidaBO.ObterProdutoBO(False).CdCEST

                            If Not CdCest Is Nothing Then
                                If CdCest.Trim.Length < 7 Then
                                    Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está com o  CEST :" & CdCest.Trim.ToString & " o mesmo é Invalido ")
                                End If
                            Else
                                Throw New Exception("O produto de código : " & _ItemNotaSaidaBO.CdProduto.ToString & " está sem CdCEST ou ele é Invalido ")
                            End If


                            ' The item is sent to the external device interface with a
                            ' whole-quantity flag (2 gives True, 1.5 gives False). When table and
                            ' sale prices differ by 0.01 or more, the difference is reported as
                            ' table minus sale: 5.00 − 4.90 = 0.10.
                            If Contexto.ParametroBO.IcUtilizaGatecash Then
                                InterfaceGunnebo.GATECASH_VendeItemEx(.NoItem, CStr(.CdProduto), RTrim(_ItemNotaSaidaBO.ObterProdutoBO(False).NmProduto), CDbl(.QtUnidade), CDbl(.VlUnitVenda), CDbl(_ItemNotaSaidaBO.QtUnidade) Mod 1 = 0, False)
                                If Math.Abs(.VlUnitTabela - .VlUnitVenda) >= 0.01 Then Call InterfaceGunnebo.GATECASH_DiferencaItem(CInt(.NoItem), CDbl(.VlUnitTabela - .VlUnitVenda))

                            End If

                        End With

                        ' The negative-stock block applies only to items without an abastecimento,
                        ' and it is checked after the item has been inserted.
                        If Contexto.EmpresaUsuariaBO.IcBloquearVendaQuandoEstoqueForNegativo Then
                            If _itemVenda.CdAbastecimento = 0 Then
                                Dim _estoque As Decimal

                                _estoque = _estoqueBP()._contultarEstoquePorProduto(_itemVenda.CdPessoaUsuaria, _itemVenda.CdProduto)
                                If _estoque < 0 Then
                                    Throw New Exception("Não é permidito vender com o estoque negativo produto de código : " & _itemVenda.CdProduto)
                                End If
                            End If
                        End If

                    Next
                    ' The totals are computed with the Contexto's pessoa usuária and the note type
                    ' captured above, and only when an item list was given.
                    Me._totalizarNotaSaida(Me.BDados, Contexto.CdPessoaUsuaria, _CdTipoNF, NoNota)

                    ' The state is checked again after the items, so the sale commits only if the
                    ' note is still editable at the end.
                    If Not NoNota <= 0 Then
                        If Not Me._verificaSePodeIncluirItemNaNota(CdPessoaUsuaria, 104, NoNota) Then
                            Throw New Exception("Para incluir o item na NFCe a condição é No_AndamentoVenda = 0 Ou 1 ,o No_StatusNFe = 0 e Ds_XML Is NULL")
                        End If
                    End If
                End If

                ' This is reached only when every step passed; it is the single point where the
                ' writes become durable.
                _trans.Complete()
            End Using

        Catch ex As Exception

            ' The original exception goes to the caller after the scope has rolled back and
            ' Finally has closed the connection.
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

        ' For new notes, this is the number returned by _incluir, not the 0 that was passed in.
        Return NoNota

    End Function

End Class
