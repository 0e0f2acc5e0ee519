' Business methods for outgoing invoices. Each public method opens the shared BDados connection,
' calls a DAL from FabricaDeDados or another business object, and closes the connection in Finally
' whether it returns or throws. Query methods turn the DAL's integer results into Boolean answers
' or return them unchanged. The loyalty region refuses a second points entry for the same note,
' then inserts the points and updates the entry's balance in one new transaction. The two larger
' methods each build a new invoice of the company's billing type, from a receivable or from
' selected NFCe, copying and re-taxing their items, then apportioning, totalling and updating
' taxes and PIS/COFINS in that order before committing.
Imports System.Transactions
Imports BriviLio.Valor.OFX
Imports System.Data.Common

Partial Public Class NotaSaidaBP


    ''' <summary>
    ''' Records the gift for note NoNota of type CdTipoNF through the DAL; any failure is rethrown
    ''' only after Finally has closed the connection.
    ''' </summary>
    Public Sub IncluirBrindeConcedido(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            NotaSaidaDAL._incluirBrindeConcedido(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' The DAL answers with an integer for vehicle CdVeiculo on DtEmissao, with NoNota also passed;
    ''' any value above zero, such as 1 or 3, becomes True, and 0 or a negative becomes False.
    ''' </summary>
    Public Function _existeBrindeParaEsseVeiculoNessaData(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As date, ByVal NoNota As Integer, ByVal CdVeiculo As String) As Boolean


        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            Dim flAcumulouPontoParaEssePlaca As Integer = NotaSaidaDAL._existeBrindeParaEsseVeiculoNessaData(BDados, CdPessoaUsuaria, DtEmissao, NoNota, CdVeiculo)

            If flAcumulouPontoParaEssePlaca > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Uses the same integer-to-Boolean pattern as the gift check, but for point accumulation
    ''' matched by vehicle or by client on DtEmissao.
    ''' </summary>
    Public Function ExisteAcumuloDePontaoParaEsseVeiculoOuClienteNessaData(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As date, ByVal CdCliente As Integer, ByVal CdVeiculo As String) As Boolean


        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            ' With neither a client (0) nor a plate there is nothing to match, so it answers False
            ' without querying. In VB a Nothing plate also compares equal to String.Empty here.
            ' The Return inside Try still runs Finally, so the connection opened above is closed.
            If CdCliente = 0 AndAlso CdVeiculo = String.Empty Then
                Return False
            End If


            Dim flAcumulouPontoParaEssePlaca As Integer = NotaSaidaDAL._existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaData(BDados, CdPessoaUsuaria, DtEmissao, CdCliente, CdVeiculo)

            If flAcumulouPontoParaEssePlaca > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Opens the shared connection around _verificaSeExisteCombustivelNaNotaSaida of this class and
    ''' returns its integer unchanged.
    ''' </summary>
    Public Function VerificaSeExisteCombustivelNaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer

        Try

            BDados.AbrirConexao()

            Return _verificaSeExisteCombustivelNaNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Has the same wrapper shape for _obterSituacaoDoCaixaDaNotaSaida: open, delegate, return its
    ''' integer, then close in Finally.
    ''' </summary>
    Public Function ObterSituacaoDoCaixaDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer

        Try

            BDados.AbrirConexao()

            Return _obterSituacaoDoCaixaDaNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Passes DsListNoNotas to the DAL as one string, without splitting or checking it here, so its
    ''' format is whatever the DAL expects.
    ''' </summary>
    Public Sub AlterarNFCeParaNaoFaturada(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal DsListNoNotas As String)

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            NotaSaidaDAL._alterarNFCeParaNaoFaturada(BDados, CdPessoaUsuaria, CdTipoNF, DsListNoNotas)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Links note NoNota to receivable CdContaAReceber through the DAL, using only the open
    ''' connection and no TransactionScope of its own.
    ''' </summary>
    Public Sub AlterarNotaParaFaturada(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdContaAReceber As Integer)

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            NotaSaidaDAL._alterarNotaParaFaturada(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdContaAReceber)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Calls the DAL's _desvincularNotaFaturadas for a single note. Like the other single-call
    ''' wrappers, it opens no transaction.
    ''' </summary>
    Public Sub DesvincularNotaFaturadas(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            NotaSaidaDAL._desvincularNotaFaturadas(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#Region "Programa de fidelidade"

    ''' <summary>
    ''' Returns the number of the new points entry as the DAL produced it, after refusing any note
    ''' that already has points.
    ''' </summary>
    Public Function IncluirPontoProgramaFidelidadePorPlaca(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdFuncionario As Integer, ByVal CdVeiculo As String, ByVal QtPontos As Decimal) As Integer

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            Dim NoLancamentoPontoPrFidelidade As Integer

            'Verificando se já houve lançamento de pontos para essa nota
            Dim LancamentoPontoBO As LancamentoPontoProgramaFidelidadeBO = _LancamentoPontoProgramaFidelidadeBP()._verificaSeHouveRegistroDePontosParaEssaNota(CdPessoaUsuaria, CdTipoNF, NoNota)

            ' A found entry means points are already recorded for this note. The exception text
            ' carries its vehicle, entry number and quantity, formatted with grouping and two
            ' decimals, so 1234.5 shows as 1,234.50 under an en-US culture. This check runs on the
            ' open connection before the transaction starts.
            If Not LancamentoPontoBO Is Nothing Then
                Throw New Exception("Já houve registro de pontos para essa nota, veículo : " & LancamentoPontoBO.CdVeiculo & ", lançamento:" & CStr(LancamentoPontoBO.NoLancamentoPontoProgramaFidelidade) & ", quantidade de pontos" & Format(LancamentoPontoBO.QtPonto, "###,###,###,##0.00"))
            End If


            ' RequiresNew starts a transaction independent of any ambient one, so the insert and
            ' the balance update commit or roll back together. The connection was opened before
            ' this scope began.
            Using TS As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                NoLancamentoPontoPrFidelidade = NotaSaidaDAL._incluirPontoProgramaFidelidadePorPlaca(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdFuncionario, CdVeiculo, QtPontos)

                'Atualiza o saldo do lançamento
                If NoLancamentoPontoPrFidelidade > 0 Then
                    ' Only a positive entry number triggers the balance update. With 0 or less the
                    ' update is skipped, yet the scope still completes and that number is
                    ' returned.
                    _LancamentoPontoProgramaFidelidadeBP()._atualizaSaldoLancamentoPontoProgramaFidelidade(NoLancamentoPontoPrFidelidade)
                End If


                ' Without Complete, disposing the scope at End Using rolls back both steps.
                TS.Complete()

            End Using

            Return NoLancamentoPontoPrFidelidade

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Returns the points quantity the DAL reports for the note as a Decimal, with the same
    ''' open-and-close pattern.
    ''' </summary>
    Public Function ObterQuantidadePontosFidelidade(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Decimal

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Try

            BDados.AbrirConexao()

            Return NotaSaidaDAL._obterQuantidadePontosFidelidade(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try


    End Function

#End Region

#Region "Nfe de Conta A Receber"

    ''' <summary>
    ''' Creates one invoice for a receivable. The header comes from ContaAReceberBO and the items
    ''' are rebuilt from ListItemNFCeBO, followed by totals and taxes. Each billed NFCe item is then
    ''' linked to the new note, and the new note number is returned.
    ''' </summary>
    Public Function IncluirNfeDeContaAReceber(ByVal CdPessoaUsuaria As Integer, _
                                      ByVal ContaAReceberBO As ContaAReceberBO, _
                                      ByVal ListItemNFCeBO As List(Of ItemNotaSaidaBO), _
                                      ByVal DsObservacao As String, _
                                      ByVal ListItensNFCeFaturadosNFCeBO As List(Of ItemNotaSaidaBO)) As Integer


        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

        Dim NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim QtItens As Integer = ListItemNFCeBO.Count
        Dim NoItem As Integer = 0


        'Acrescentando na observacao das Notas fiscais do cliente as nfce
        Dim LsNoNotaNFCe = From n In ListItensNFCeFaturadosNFCeBO _
                          Select n.NoNota _
                          Distinct

        ' The query above yields the distinct NFCe numbers and is evaluated here by String.Join,
        ' before the Try. Items from notes 101, 101 and 102 turn DsObservacao "OBS" into "OBS
        ' TRIBUTADO POR NFCE: 101,102". An empty list leaves nothing after the colon.
        DsObservacao = DsObservacao & " TRIBUTADO POR NFCE: " & String.Join(",", LsNoNotaNFCe)

        Try

            ' The connection is opened inside the new scope, so the header, the items and all
            ' recalculations belong to this one transaction.
            Using TS As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Preenchendo os novos dados para incluir em nota saida
                With NotaSaidaBO

                    ' User and note type come from Contexto, not from the receivable. Number,
                    ' status, sequence, XML and key fields are reset to zero or empty for a fresh
                    ' note.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = Contexto.EmpresaUsuariaBO.CdTipoNfFaturamento
                    .NoNota = 0
                    .NoStatusNFe = 0
                    .CdSequencialNota = 0
                    .NoStatusNFe = 0
                    .DsXML = Nothing

                    .CdCaixa = 0

                    .DsChaveNfe = String.Empty
                    .DsProtocoloNfe = String.Empty
                    .DsDestacadoIcmsST = String.Empty
                    .DsImpostoIBPT = String.Empty
                    .NmObservacao = String.Empty

                    .CdVendedor = 0

                    .CdPessoa = ContaAReceberBO.CdPessoa
                    .CdDestinatario = ContaAReceberBO.CdPessoa

                    .dtEmissao = Now

                    .DtVencimento = ContaAReceberBO.DtVencimento

                    .VlTotal = ContaAReceberBO.VlDebito
                    .VlTotProd = 0
                    .VlTotalLiquido = 0
                    .CdContaAReceber = ContaAReceberBO.CdContaAReceber

                    ' Stores the time as 24-hour text, for example 14:05:09.
                    .HrEmissao = Now.ToString("HH:mm:ss")
                    .CdCfop = "5929"
                    .CdOperacao = 91

                    .FlFatVariosCupons = True
                    .FlFatUnicoCupom = False

                    .NmIdCliente = "TRIBUTADO POR NFCE"
                    ' The observation built before the Try replaces the empty value assigned a few
                    ' lines earlier.
                    .NmObservacao = DsObservacao
                    .IcDestacadoIcmsST = 1

                    ' The items below read NotaSaidaBO.NoNota after this insert to attach
                    ' themselves to this header.
                    ._incluir()

                End With

                'Criando os itens
                If ListItemNFCeBO.Count > 0 Then

                    'Preenchendo os itens
                    For Each ItemNotaSaidaBO As ItemNotaSaidaBO In ListItemNFCeBO

                        ' Items are renumbered 1, 2, 3 in list order, whatever their numbers were
                        ' in the source notes.
                        NoItem = NoItem + 1

                        Dim ItemNotaSaidaNovoBO As New ItemNotaSaidaBO(BDados)

                        With ItemNotaSaidaNovoBO

                            .CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
                            .CdTipoNF = NotaSaidaBO.CdTipoNF
                            .NoNota = NotaSaidaBO.NoNota
                            .NoItem = NoItem
                            .CdProduto = ItemNotaSaidaBO.CdProduto
                            ' Quantity is derived as value over unit price, for example 13.50 /
                            ' 4.50 = 3.
                            .QtUnidade = (ItemNotaSaidaBO.VlSomaItem / ItemNotaSaidaBO.VlUnitVenda)
                            .NoTipo = ItemNotaSaidaBO.NoTipo
                            .TxIcms = ItemNotaSaidaBO.TxIcms
                            .TxBaseCalculo = ItemNotaSaidaBO.TxBaseCalculo
                            .NoTribIcms = ItemNotaSaidaBO.NoTribIcms
                            .VlSomaItem = ItemNotaSaidaBO.VlSomaItem
                            .NoSitTributaria = ItemNotaSaidaBO.NoSitTributaria
                            .VlUnitVenda = ItemNotaSaidaBO.VlUnitVenda


                            'verfifica se é para exibir um Valor Liquido ao cliente e o valor total de desconto
                            If Contexto.EmpresaUsuariaBO.IcEmitirNotaFiscalComValorLiquido = True Then

                                ' For net-value invoices the table price equals the sale price, so
                                ' the item shows neither a discount nor a surcharge.
                                .VlUnitVenda = ItemNotaSaidaBO.VlUnitVenda
                                .VlUnitTabela = ItemNotaSaidaBO.VlUnitVenda
                                .VlDescontoItem = 0
                                .VlAcrescimoItem = 0

                            Else

                                .VlUnitVenda = ItemNotaSaidaBO.VlUnitVenda
                                .VlUnitTabela = ItemNotaSaidaBO.VlUnitTabela

                                ' Otherwise the gap between the sale price and the table price
                                ' becomes a discount or a surcharge, never both.
                                If ItemNotaSaidaBO.VlUnitVenda = ItemNotaSaidaBO.VlUnitTabela Then
                                    .VlDescontoItem = 0
                                    .VlAcrescimoItem = 0
                                ElseIf ItemNotaSaidaBO.VlUnitVenda < ItemNotaSaidaBO.VlUnitTabela Then
                                    ' Discount is the table price times the source quantity,
                                    ' rounded to cents, minus the item value. Table 5.00, quantity
                                    ' 3 and value 13.50 give 15.00 - 13.50 = 1.50.
                                    .VlDescontoItem = Math.Round(Math.Round(ItemNotaSaidaBO.VlUnitTabela * ItemNotaSaidaBO.QtUnidade, 2) - ItemNotaSaidaBO.VlSomaItem, 2)
                                    .VlAcrescimoItem = 0
                                Else
                                    .VlDescontoItem = 0
                                    ' Surcharge mirrors the discount: table 5.00, quantity 3 and
                                    ' value 16.20 give 16.20 - 15.00 = 1.20.
                                    .VlAcrescimoItem = Math.Round(ItemNotaSaidaBO.VlSomaItem - Math.Round(ItemNotaSaidaBO.VlUnitTabela * ItemNotaSaidaBO.QtUnidade, 2), 2)
                                End If

                            End If

                            'Buscando os cfop de venda de acordo com o estado
                            If NotaSaidaBO._obterPessoa(False)._obterCidade(False).CdUF = Contexto.EmpresaUsuariaBO._obterPessoa(False)._obterCidade(False).CdUF Then
                                ' A destination UF equal to the company's UF selects the product
                                ' nature's in-state CFOP and complement. Any other UF selects the
                                ' interstate pair.
                                .CdCfopItem = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCFOPNotaCupomEstadual
                                .CdCompCFOP = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCompCFOPNotaCupomEstadual
                            Else
                                .CdCfopItem = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCFOPNotaCupomInterestadual
                                .CdCompCFOP = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCompCFOPNotaCupomInterestadual
                            End If

                            'Alterando a tributação de ICMS caso exista alteração.
                            .NoTribIcms = ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTribIcms
                            ' ICMS is recomputed from the product only for product NoTipo 1 or 3
                            ' whose source CST is 000 or 020. Other items keep the rate and base
                            ' copied from the source item.
                            If ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTipo = 1 OrElse ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTipo = 3 Then
                                If ItemNotaSaidaBO.NoSitTributaria = "000" OrElse ItemNotaSaidaBO.NoSitTributaria = "020" Then
                                    .TxIcms = ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxIcms
                                    .TxBaseCalculo = ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxBaseCalculo

                                    ' Base is quantity times price rounded to cents, times the
                                    ' base percentage, rounded half away from zero. For example, 3
                                    ' x 4.50 = 13.50 and 60% of that is 8.10; at 12% ICMS the tax
                                    ' is 0.972, stored as 0.97.
                                    .VlBCIcmsItem = (Math.Round(CDbl(Math.Round(.QtUnidade * .VlUnitVenda, 2, MidpointRounding.AwayFromZero)) * (ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxBaseCalculo / 100), 2, MidpointRounding.AwayFromZero))
                                    .VlIcmsItem = Math.Round((.VlBCIcmsItem * .TxIcms) / 100, 2, MidpointRounding.AwayFromZero)

                                End If

                            End If

                            ' When the product shows prior ICMS ST, base and tax scale with
                            ' quantity and are not rounded. Quantity 2 with unit base 3.10 gives
                            ' 6.20, and at 17% the tax is 1.054.
                            If ItemNotaSaidaNovoBO.ObterProdutoBO(False).IcDestacarIcmsST Then
                                .VlBaseCalculoIcmsStAnterior = (.QtUnidade * ItemNotaSaidaNovoBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior)
                                .VlIcmsStAnterior = ((.QtUnidade * ItemNotaSaidaNovoBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior) * ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxIcmsStAnterior) / 100
                            End If

                            ' The stored NoTribIcms ends as the source item's value, replacing the
                            ' product value assigned before the ICMS check.
                            .NoTribIcms = ItemNotaSaidaBO.NoTribIcms
                            .CdKardex = 0
                            .CdAbastecimento = 0
                            ._incluir()

                        End With

                    Next

                Else
                    ' An empty item list throws inside the scope, so the header inserted above is
                    ' rolled back with it.
                    Throw New Exception("Não foi encontrado nenhum item para gerar a nota:")
                End If


                'Ratear o Desconto e fazer a baixa nos itens
                If NotaSaidaBO.VlDesconto > 0 Then
                    ' Apportioning runs only when the header holds a positive VlDesconto, and it
                    ' always comes before totalling.
                    _ratearDescontaNoItemNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota, NotaSaidaBO.VlDesconto)
                End If
                _totalizarNotaSaida(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                'Atualizar as informações sobre os impostos do item
                _atualizarInformacaoImpostosNotaSaida(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                'Atualizar os CSTs e as Naturezas da Receita do Pis e Cofins da Nota Fiscal
                _atualizarCstENaturezaPisCofins(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                ' Completing here commits the header, items and recalculations together.
                TS.Complete()
            End Using

            'Associar as faturas com esse NFCe
            For Each item As ItemNotaSaidaBO In ListItensNFCeFaturadosNFCeBO
                ' This linking runs after End Using, outside the completed transaction. Each
                ' billed NFCe item, identified by its note and item number, is associated with the
                ' new note.
                NotaSaidaDAL._associarNFeDaFaturaNaNFCe(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.NoNota, item.NoNota, item.NoItem)
            Next

            'Retornando o numero da nota criada
            Return NotaSaidaBO.NoNota

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try


    End Function

#End Region

#Region "Nfe de NFCe"

    ''' <summary>
    ''' Consolidates the selected NFCe for ClienteBO into one invoice. It gathers their items,
    ''' clones the first selected note's header with fresh identifiers, rebuilds the items,
    ''' recalculates, and links the NFCe to the new note, all in one transaction. Returns the new
    ''' note number.
    ''' </summary>
    Public Function IncluirNfeDeNfce(ByVal CdPessoaUsuaria As Integer, _
                                     ByVal ClienteBO As ClienteBO, _
                                     ByVal ListNotaSaidaSelecionadaBO As List(Of NotaSaidaBO), _
                                     Optional ByVal CdCaixa As Integer = 0, _
                                     Optional ByVal DsSerieComputador As String = "", _
                                     Optional ByVal DsObservacao As String = "") As Integer

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim ListItemNFCeBO As New List(Of ItemNotaSaidaBO)

        Dim NotaSaidaBO As New NotaSaidaBO(BDados)
        Dim DsListNoNotas As String = String.Empty
        Dim QtItens As Integer = ListItemNFCeBO.Count
        Dim QtNotas As Integer = 0
        Dim NoItem As Integer = 0

        'Montando a lista com os números das nfce selecionadas
        For Each NotaSaidaSelecionadaBO As NotaSaidaBO In ListNotaSaidaSelecionadaBO

            QtNotas = QtNotas + 1

            ' Builds the comma list, so notes 101 and 102 give "101,102". This string feeds both
            ' the item lookup and the final association.
            If DsListNoNotas = String.Empty Then
                DsListNoNotas = CStr(NotaSaidaSelecionadaBO.NoNota)
            Else
                DsListNoNotas = DsListNoNotas & "," & NotaSaidaSelecionadaBO.NoNota.ToString()
            End If

        Next

        'Buscando os itens das nfce
        ListItemNFCeBO = _ItemNotaSaidaBP().ObterItensDeNfce(CdPessoaUsuaria, DsListNoNotas)

        Try

            Using TS As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Preenchendo os novos dados para incluir em nota saida a partir da primeira nfce
                With NotaSaidaBO

                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    ' The header starts as a copy of the first selected NFCe, loaded by
                    ' _consultar. An empty selection fails here with an index exception inside the
                    ' scope.
                    .CdTipoNF = ListNotaSaidaSelecionadaBO(0).CdTipoNF
                    .NoNota = ListNotaSaidaSelecionadaBO(0).NoNota
                    ._consultar()

                    ' After loading, type, number, status, XML, keys and totals are overwritten
                    ' with billing-type and zero or empty values. Loaded fields not reset below,
                    ' such as VlDesconto and DsSerieComputador, are kept.
                    .CdTipoNF = Contexto.EmpresaUsuariaBO.CdTipoNfFaturamento
                    .NoNota = 0
                    .NoStatusNFe = 0
                    .CdSequencialNota = 0
                    .NoStatusNFe = 0
                    .DsXML = Nothing

                    .CdCaixa = 0

                    .DsChaveNfe = String.Empty
                    .DsProtocoloNfe = String.Empty
                    .DsDestacadoIcmsST = String.Empty
                    .DsImpostoIBPT = String.Empty
                    .NmObservacao = String.Empty

                    .CdVendedor = 0

                    .CdPessoa = ClienteBO.CdCliente

                    .dtEmissao = Now
                    .DtSaida = Now
                    ' Parsing the text of Now drops the sub-second part, so both dates hold the
                    ' current moment to the whole second.
                    .DtVencimento = DateTime.Parse(CStr(Now))
                    .DtFaturamento = DateTime.Parse(CStr(Now))

                    .VlTotal = 0
                    .VlTotProd = 0
                    .VlTotalLiquido = 0
                    .CdContaAReceber = 0

                    .HrEmissao = Format(Now, "HH:mm:ss")
                    .CdCfop = "-"
                    .CdOperacao = 91

                    .FlFatVariosCupons = True
                    .FlFatUnicoCupom = True

                    .NmIdCliente = "TRIBUTADO POR NFCE"

                    'Montando a observação da nota com a observação do cliente
                    If DsObservacao <> String.Empty Then
                        ' When both texts are present, "entrega" and "pagar em 30 dias" become
                        ' "ENTREGA ;PAGAR EM 30 DIAS". When only one is present, it is used as
                        ' given, without trimming or upper-casing.
                        If ClienteBO.DsObservacaoNfFatura <> String.Empty Then
                            .NmObservacao = DsObservacao.ToUpper.Trim & " ;" & ClienteBO.DsObservacaoNfFatura.ToUpper.Trim
                        Else
                            .NmObservacao = DsObservacao
                        End If
                    Else
                        .NmObservacao = ClienteBO.DsObservacaoNfFatura
                    End If

                    ' A zero caixa or an empty series leaves in place the value reset or loaded
                    ' above.
                    If CdCaixa <> 0 Then
                        .CdCaixa = CdCaixa
                    End If

                    If DsSerieComputador <> String.Empty Then
                        .DsSerieComputador = DsSerieComputador
                    End If

                    ._incluir()

                End With

                'Criando os itens
                If ListItemNFCeBO.Count > 0 Then

                    'Preenchendo os itens
                    For Each ItemNFCeBO As ItemNotaSaidaBO In ListItemNFCeBO

                        ' Numbering runs from 1 across the combined items of all selected NFCe.
                        NoItem = NoItem + 1

                        Dim ItemNotaSaidaNovoBO As New ItemNotaSaidaBO(BDados)

                        With ItemNotaSaidaNovoBO

                            .CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
                            .CdTipoNF = NotaSaidaBO.CdTipoNF
                            .NoNota = NotaSaidaBO.NoNota
                            .NoItem = NoItem
                            .CdProduto = ItemNFCeBO.CdProduto
                            ' Quantity is derived as value over unit price, the same way as in the
                            ' receivable invoice.
                            .QtUnidade = (ItemNFCeBO.VlSomaItem / ItemNFCeBO.VlUnitVenda)
                            .NoTipo = ItemNFCeBO.NoTipo
                            .TxIcms = ItemNFCeBO.TxIcms
                            .TxBaseCalculo = ItemNFCeBO.TxBaseCalculo
                            .NoTribIcms = ItemNFCeBO.NoTribIcms
                            .VlSomaItem = ItemNFCeBO.VlSomaItem
                            .NoSitTributaria = ItemNFCeBO.NoSitTributaria
                            .VlUnitVenda = ItemNFCeBO.VlUnitVenda
                            .VlDescontoItem = ItemNFCeBO.VlDescontoItem

                            'verfifica se é para exibir um Valor Liquido ao cliente e o valor total de desconto
                            If Contexto.EmpresaUsuariaBO.IcEmitirNotaFiscalComValorLiquido Then

                                ' In either setting the table price is the product's current price
                                ' from _obterPrecoDoProduto, and the discount is copied from the
                                ' NFCe item with no surcharge. The net-value flag therefore
                                ' changes nothing in these fields.
                                .VlUnitVenda = ItemNFCeBO.VlUnitVenda
                                .VlUnitTabela = _ProdutoBP()._obterPrecoDoProduto(ItemNotaSaidaNovoBO.CdPessoaUsuaria, ItemNotaSaidaNovoBO.CdProduto)
                                .VlDescontoItem = ItemNFCeBO.VlDescontoItem
                                .VlAcrescimoItem = 0

                            Else

                                .VlUnitVenda = ItemNFCeBO.VlUnitVenda
                                .VlUnitTabela = _ProdutoBP()._obterPrecoDoProduto(ItemNotaSaidaNovoBO.CdPessoaUsuaria, ItemNotaSaidaNovoBO.CdProduto)
                                .VlDescontoItem = ItemNFCeBO.VlDescontoItem
                                .VlAcrescimoItem = 0

                            End If

                            'Buscando os cfop de venda de acordo com o estado
                            If NotaSaidaBO._obterPessoa(False)._obterCidade(False).CdUF = Contexto.EmpresaUsuariaBO._obterPessoa(False)._obterCidade(False).CdUF Then
                                .CdCfopItem = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCFOPNotaCupomEstadual
                                .CdCompCFOP = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCompCFOPNotaCupomEstadual
                            Else
                                .CdCfopItem = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCFOPNotaCupomInterestadual
                                .CdCompCFOP = ItemNotaSaidaNovoBO.ObterProdutoBO(False)._obterNaturezaProduto(False).CdCompCFOPNotaCupomInterestadual
                            End If

                            'Alterando a tributação de ICMS caso exista alteração.
                            .NoTribIcms = ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTribIcms
                            ' Applies the same ICMS recomputation rule and the same rounding as
                            ' the receivable invoice.
                            If ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTipo = 1 OrElse ItemNotaSaidaNovoBO.ObterProdutoBO(False).NoTipo = 3 Then
                                If ItemNFCeBO.NoSitTributaria = "000" OrElse ItemNFCeBO.NoSitTributaria = "020" Then
                                    .TxIcms = ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxIcms
                                    .TxBaseCalculo = ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxBaseCalculo

                                    .VlBCIcmsItem = (Math.Round(CDbl(Math.Round(.QtUnidade * .VlUnitVenda, 2, MidpointRounding.AwayFromZero)) * (ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxBaseCalculo / 100), 2, MidpointRounding.AwayFromZero))
                                    .VlIcmsItem = Math.Round((.VlBCIcmsItem * .TxIcms) / 100, 2, MidpointRounding.AwayFromZero)

                                End If

                            End If

                            If ItemNotaSaidaNovoBO.ObterProdutoBO(False).IcDestacarIcmsST Then
                                .VlBaseCalculoIcmsStAnterior = (.QtUnidade * ItemNotaSaidaNovoBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior)
                                .VlIcmsStAnterior = ((.QtUnidade * ItemNotaSaidaNovoBO.ObterProdutoBO(False).VlBaseCalculoIcmsStAnterior) * ItemNotaSaidaNovoBO.ObterProdutoBO(False).TxIcmsStAnterior) / 100
                            End If

                            ' As before, the source item's NoTribIcms is the final value stored.
                            .NoTribIcms = ItemNFCeBO.NoTribIcms
                            .CdKardex = 0
                            .CdAbastecimento = 0
                            ._incluir()

                        End With

                    Next

                Else
                    ' As in the receivable invoice, the header is rolled back when the NFCe list
                    ' has no items.
                    Throw New Exception("Não foi encontrado nenhum item para gerar a nota:")
                End If


                'Ratear o Desconto e fazer a baixa nos itens
                If NotaSaidaBO.VlDesconto > 0 Then
                    ' VlDesconto here is whatever the first NFCe header carried after _consultar,
                    ' since it is not reset above.
                    _ratearDescontaNoItemNotaSaida(BDados, Contexto.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota, NotaSaidaBO.VlDesconto)
                End If
                _totalizarNotaSaida(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                'Atualizar as informações sobre os impostos do item
                _atualizarInformacaoImpostosNotaSaida(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                'Atualizar os CSTs e as Naturezas da Receita do Pis e Cofins da Nota Fiscal
                _atualizarCstENaturezaPisCofins(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)

                'Associar a nota criada com as nfce
                NotaSaidaDAL._associarNfANFCe(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota, DsListNoNotas)

                ' Here the NFCe association sits inside the scope, so it commits or rolls back
                ' together with the new note.
                TS.Complete()
            End Using

            'Retornando o numero da nota criada
            Return NotaSaidaBO.NoNota

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

End Class
