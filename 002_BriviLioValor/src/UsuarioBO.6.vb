' Decides whether two user records hold the same identifiers, stored password, name, access level,
' limits and every listed permission flag, by comparing them one property at a time. All of the
' work sits in one Friend function that reads the current instance and the instance it is given
' and assigns to neither, so there is no shared state and no required order of calls. Control
' falls through a long chain of early-return checks. The first unequal pair ends the call with
' False, and only a run with no mismatch reaches the final True. The result is a plain yes or no,
' with no report of which property differed.
#Region " Imports "

Imports System.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Util

#End Region

Partial Public Class UsuarioBO
#Region " Select "

#Region " _objetoEIgual "

    ''' <summary>
    ''' Returns True only when every property listed below matches between this instance and the
    ''' argument. The first difference returns False and skips the remaining checks. A property that
    ''' exists on the class but is not listed here is never looked at. Two records that differ only
    ''' in such a property still compare equal, so any new permission field must be added here to be
    ''' seen as a change. The argument must not be Nothing: the first member access inside the With
    ''' block would throw a NullReferenceException rather than return False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal UsuarioBO As UsuarioBO) As Boolean
        ' Inside this block a leading dot refers to the argument, which shares the class name,
        ' while Me refers to the current instance.
        With UsuarioBO

            ' Identity fields are checked first. The order of the checks only decides how early a
            ' mismatch returns, not whether the result is True or False.
            If .CdFuncionario <> Me.CdFuncionario Then Return False
            ' Identity codes count like any other field. If this instance holds CdPessoaUsuaria 10
            ' and the argument holds 11, the call returns False here even when every permission
            ' below is the same, so a permission profile copied onto another person never compares
            ' equal to its source.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            ' CdUsuario is checked separately from CdFuncionario and CdPessoaUsuaria, so two
            ' instances must agree on all three codes before any password or permission is
            ' examined.
            If .CdUsuario <> Me.CdUsuario Then Return False
            ' The stored encrypted password is compared exactly as it stands. Nothing here
            ' decrypts or recomputes it, so only an identical stored value counts as the same
            ' password.
            If .DsCriptoSenha <> Me.DsCriptoSenha Then Return False
            ' This flag stands alone and has no lettered siblings in the list. It is read right
            ' after the password and before the first permission group.
            If .FlDescontoAbastecimento <> Me.FlDescontoAbastecimento Then Return False
            ' Flags that share a prefix are compared one at a time. A single differing suffix
            ' letter is enough to report a change, even when the other flags of that group match.
            If .FlCBancosA <> Me.FlCBancosA Then Return False
            ' Visual Basic identifiers are not case-sensitive, so the lowercase c in FlcBancosC
            ' and FlcBancosE is just how the member is written here; the same property would be
            ' read if it were spelled FlCBancosC. Mixed casing across this method therefore
            ' changes nothing about which value is compared.
            If .FlcBancosC <> Me.FlcBancosC Then Return False
            If .FlcBancosE <> Me.FlcBancosE Then Return False
            If .FlCBancosI <> Me.FlCBancosI Then Return False
            ' Worked case: if FlCBicosA is equal on both sides but FlCBicosC differs, the call
            ' returns False on the next line and never reads FlCBicosE, FlCBicosI or any property
            ' further down.
            If .FlCBicosA <> Me.FlCBicosA Then Return False
            If .FlCBicosC <> Me.FlCBicosC Then Return False
            If .FlCBicosE <> Me.FlCBicosE Then Return False
            If .FlCBicosI <> Me.FlCBicosI Then Return False
            If .FlcCarCobA <> Me.FlcCarCobA Then Return False
            If .FlcCarCobC <> Me.FlcCarCobC Then Return False
            If .FlcCarCobE <> Me.FlcCarCobE Then Return False
            If .FlcCarCobI <> Me.FlcCarCobI Then Return False
            If .FlCCartaoA <> Me.FlCCartaoA Then Return False
            If .FlCCartaoC <> Me.FlCCartaoC Then Return False
            If .FlCCartaoE <> Me.FlCCartaoE Then Return False
            If .FlCCartaoI <> Me.FlCCartaoI Then Return False
            ' The Cliente group keeps its four lettered flags together. The extra Cliente-named
            ' flags that follow are checked separately, and they are not implied by these four
            ' matching.
            If .FlCClienteA <> Me.FlCClienteA Then Return False
            If .FlCClienteC <> Me.FlCClienteC Then Return False
            If .FlCClienteE <> Me.FlCClienteE Then Return False
            If .FlCClienteI <> Me.FlCClienteI Then Return False
            If .FlcClienteCobBloqI <> Me.FlcClienteCobBloqI Then Return False
            If .FlcClienteComI <> Me.FlcClienteComI Then Return False
            If .FlCClienteCredI <> Me.FlCClienteCredI Then Return False

            ' The blank line above only separates these two long-named flags visually. They are
            ' compared exactly like the neighbouring ones and can end the call just as early.
            If .FlCClienteLibCreditoI <> Me.FlCClienteLibCreditoI Then Return False
            If .FlCClienteLibVendaCupomAssinadoI <> Me.FlCClienteLibVendaCupomAssinadoI Then Return False

            If .FlCConBanA <> Me.FlCConBanA Then Return False
            If .FlCConBanC <> Me.FlCConBanC Then Return False
            If .FlCConBanE <> Me.FlCConBanE Then Return False
            If .FlCConBanI <> Me.FlCConBanI Then Return False
            ' FlcCondEspecialPrecoU carries a U suffix and has no lettered siblings here, as do
            ' FlEFaturamentoU and FlmCaixaConferenciaU further down. Each is compared as a single
            ' value.
            If .FlcCondEspecialPrecoU <> Me.FlcCondEspecialPrecoU Then Return False
            If .FlCFornecedorA <> Me.FlCFornecedorA Then Return False
            If .FlCFornecedorC <> Me.FlCFornecedorC Then Return False
            If .FlCFornecedorE <> Me.FlCFornecedorE Then Return False
            If .FlCFornecedorI <> Me.FlCFornecedorI Then Return False
            If .FlCFuncionarioA <> Me.FlCFuncionarioA Then Return False
            If .FlCFuncionarioC <> Me.FlCFuncionarioC Then Return False
            If .FlCFuncionarioE <> Me.FlCFuncionarioE Then Return False
            If .FlCFuncionarioI <> Me.FlCFuncionarioI Then Return False
            ' This flag sits alphabetically between the Funcionario and PonVen groups rather than
            ' beside the other Cliente-related names. Its position only decides how early a
            ' mismatch on it is found.
            If .FlCLiberarLimiteCreditoAcimaValorPadraoI <> Me.FlCLiberarLimiteCreditoAcimaValorPadraoI Then Return False
            If .FlCPonVenA <> Me.FlCPonVenA Then Return False
            If .FlCPonVenC <> Me.FlCPonVenC Then Return False
            If .FlCPonVenE <> Me.FlCPonVenE Then Return False
            If .FlCPonVenI <> Me.FlCPonVenI Then Return False
            If .FlCProdutosA <> Me.FlCProdutosA Then Return False
            If .FlCProdutosC <> Me.FlCProdutosC Then Return False
            If .FlCProdutosE <> Me.FlCProdutosE Then Return False
            If .FlCProdutosI <> Me.FlCProdutosI Then Return False
            If .FlCSecoesA <> Me.FlCSecoesA Then Return False
            If .FlCSecoesC <> Me.FlCSecoesC Then Return False
            If .FlCSecoesE <> Me.FlCSecoesE Then Return False
            If .FlCSecoesI <> Me.FlCSecoesI Then Return False
            ' The Usuarios group is compared like every other lettered group. A change to any one
            ' of these four flags alone is enough for the method to report the records as
            ' different.
            If .FlCUsuariosA <> Me.FlCUsuariosA Then Return False
            If .FlCUsuariosC <> Me.FlCUsuariosC Then Return False
            If .FlCUsuariosE <> Me.FlCUsuariosE Then Return False
            If .FlCUsuariosI <> Me.FlCUsuariosI Then Return False
            If .FlCVeiculosA <> Me.FlCVeiculosA Then Return False
            If .FlCVeiculosC <> Me.FlCVeiculosC Then Return False
            If .FlCVeiculosE <> Me.FlCVeiculosE Then Return False
            If .FlCVeiculosI <> Me.FlCVeiculosI Then Return False
            If .FlEFaturamentoU <> Me.FlEFaturamentoU Then Return False
            If .FlEFecDiarioA <> Me.FlEFecDiarioA Then Return False
            If .FlEFecDiarioC <> Me.FlEFecDiarioC Then Return False
            If .FlEFecDiarioE <> Me.FlEFecDiarioE Then Return False
            If .FlEFecDiarioI <> Me.FlEFecDiarioI Then Return False
            If .FlmCaixaConferenciaU <> Me.FlmCaixaConferenciaU Then Return False
            If .FlMCobrancasA <> Me.FlMCobrancasA Then Return False
            If .FlMCobrancasC <> Me.FlMCobrancasC Then Return False
            If .FlMCobrancasE <> Me.FlMCobrancasE Then Return False
            If .FlMCobrancasI <> Me.FlMCobrancasI Then Return False
            If .FlMColetaDeSangriaA <> Me.FlMColetaDeSangriaA Then Return False
            If .FlMColetaDeSangriaC <> Me.FlMColetaDeSangriaC Then Return False
            If .FlMColetaDeSangriaE <> Me.FlMColetaDeSangriaE Then Return False
            If .FlMColetaDeSangriaI <> Me.FlMColetaDeSangriaI Then Return False
            If .FlMConCorA <> Me.FlMConCorA Then Return False
            If .FlMConCorC <> Me.FlMConCorC Then Return False
            If .FlMConCorE <> Me.FlMConCorE Then Return False
            If .FlMConCorI <> Me.FlMConCorI Then Return False

            ' The ColetaDeSangria and ConferenciaDeColetaDeSangria groups are distinct sets of
            ' four flags, and a match on one set says nothing about the other. The surrounding
            ' blank lines are visual only.
            If .FlMConferenciaDeColetaDeSangriaA <> Me.FlMConferenciaDeColetaDeSangriaA Then Return False
            If .FlMConferenciaDeColetaDeSangriaC <> Me.FlMConferenciaDeColetaDeSangriaC Then Return False
            If .FlMConferenciaDeColetaDeSangriaE <> Me.FlMConferenciaDeColetaDeSangriaE Then Return False
            If .FlMConferenciaDeColetaDeSangriaI <> Me.FlMConferenciaDeColetaDeSangriaI Then Return False

            If .FlMConPagA <> Me.FlMConPagA Then Return False
            If .FlMConPagC <> Me.FlMConPagC Then Return False
            If .FlMConPagE <> Me.FlMConPagE Then Return False
            If .FlMConPagI <> Me.FlMConPagI Then Return False
            If .FlMContasAPagarA <> Me.FlMContasAPagarA Then Return False
            If .FlMContasAPagarC <> Me.FlMContasAPagarC Then Return False
            If .FlMContasAPagarE <> Me.FlMContasAPagarE Then Return False
            If .FlMContasAPagarI <> Me.FlMContasAPagarI Then Return False
            ' A lone I-suffixed flag inside the M-prefixed run, with no A, C or E counterpart in
            ' this list.
            If .FlMContasReceberLibJurosI <> Me.FlMContasReceberLibJurosI Then Return False
            If .FlMCupomFiscalA <> Me.FlMCupomFiscalA Then Return False
            If .FlMCupomFiscalC <> Me.FlMCupomFiscalC Then Return False
            If .FlMCupomFiscalE <> Me.FlMCupomFiscalE Then Return False
            If .FlMCupomFiscalI <> Me.FlMCupomFiscalI Then Return False
            If .FlMDespesasA <> Me.FlMDespesasA Then Return False
            If .FlMDespesasC <> Me.FlMDespesasC Then Return False
            If .FlMDespesasE <> Me.FlMDespesasE Then Return False
            If .FlMDespesasI <> Me.FlMDespesasI Then Return False
            If .FlMEmprestimoA <> Me.FlMEmprestimoA Then Return False
            If .FlMEmprestimoC <> Me.FlMEmprestimoC Then Return False
            If .FlMEmprestimoE <> Me.FlMEmprestimoE Then Return False
            If .FlMEmprestimoI <> Me.FlMEmprestimoI Then Return False
            If .FlMFecCaiA <> Me.FlMFecCaiA Then Return False
            If .FlMFecCaiC <> Me.FlMFecCaiC Then Return False
            If .FlMFecCaiE <> Me.FlMFecCaiE Then Return False
            If .FlMFecCaiI <> Me.FlMFecCaiI Then Return False
            If .FlMInventarioDeEstoqueA <> Me.FlMInventarioDeEstoqueA Then Return False
            If .FlMInventarioDeEstoqueC <> Me.FlMInventarioDeEstoqueC Then Return False
            If .FlMInventarioDeEstoqueE <> Me.FlMInventarioDeEstoqueE Then Return False
            If .FlMInventarioDeEstoqueI <> Me.FlMInventarioDeEstoqueI Then Return False
            If .FlMLanBanA <> Me.FlMLanBanA Then Return False
            If .FlMLanBanC <> Me.FlMLanBanC Then Return False
            If .FlMLanBanE <> Me.FlMLanBanE Then Return False
            If .FlMLanBanI <> Me.FlMLanBanI Then Return False
            ' FlMLiberarChequeRestricao has no suffix letter at all. It is compared as one value
            ' between the LanBan and NotaEntrada groups.
            If .FlMLiberarChequeRestricao <> Me.FlMLiberarChequeRestricao Then Return False
            If .FlMNotaEntradaA <> Me.FlMNotaEntradaA Then Return False
            If .FlMNotaEntradaC <> Me.FlMNotaEntradaC Then Return False
            If .FlMNotaEntradaE <> Me.FlMNotaEntradaE Then Return False
            If .FlMNotaEntradaI <> Me.FlMNotaEntradaI Then Return False
            If .FlMNotaSaidaA <> Me.FlMNotaSaidaA Then Return False
            If .FlMNotaSaidaC <> Me.FlMNotaSaidaC Then Return False
            If .FlMNotaSaidaE <> Me.FlMNotaSaidaE Then Return False
            If .FlMNotaSaidaI <> Me.FlMNotaSaidaI Then Return False
            ' The OS group uses a two-letter stem, so these four names differ only in their last
            ' letter. A slip in that letter while editing would compare a different property
            ' without any error.
            If .FlMOSA <> Me.FlMOSA Then Return False
            If .FlMOSC <> Me.FlMOSC Then Return False
            If .FlMOSE <> Me.FlMOSE Then Return False
            If .FlMOSI <> Me.FlMOSI Then Return False
            If .FlMPagamentosI <> Me.FlMPagamentosI Then Return False
            ' FlMPermitidoAfericoes is a separate property from FlPermitidoRelAfericoes checked
            ' further down. The two names share a word but are compared independently, so each can
            ' differ on its own.
            If .FlMPermitidoAfericoes <> Me.FlMPermitidoAfericoes Then Return False
            If .FlMPosFinI <> Me.FlMPosFinI Then Return False
            If .FlMTraEstA <> Me.FlMTraEstA Then Return False
            If .FlMTraEstC <> Me.FlMTraEstC Then Return False
            If .FlMTraEstE <> Me.FlMTraEstE Then Return False
            If .FlMTraEstI <> Me.FlMTraEstI Then Return False
            ' From here to FlPermitidoRelVendas each report flag has its own property with no
            ' suffix letter. A new report flag needs its own line in this run before a change to
            ' it can be detected.
            If .FlPermitidoRelAbastecimentos <> Me.FlPermitidoRelAbastecimentos Then Return False
            If .FlPermitidoRelAfericoes <> Me.FlPermitidoRelAfericoes Then Return False
            If .FlPermitidoRelCaixaGeral <> Me.FlPermitidoRelCaixaGeral Then Return False
            If .FlPermitidoRelCaixasVendasRecebimentos <> Me.FlPermitidoRelCaixasVendasRecebimentos Then Return False
            If .FlPermitidoRelCapitalDeGiro <> Me.FlPermitidoRelCapitalDeGiro Then Return False
            If .FlPermitidoRelCheques <> Me.FlPermitidoRelCheques Then Return False
            If .FlPermitidoRelClientes <> Me.FlPermitidoRelClientes Then Return False
            If .FlPermitidoRelCompras <> Me.FlPermitidoRelCompras Then Return False
            If .FlPermitidoRelConciliacaoDosTanques <> Me.FlPermitidoRelConciliacaoDosTanques Then Return False
            If .FlPermitidoRelContasAPagar <> Me.FlPermitidoRelContasAPagar Then Return False
            If .FlPermitidoRelContasAReceber <> Me.FlPermitidoRelContasAReceber Then Return False
            ' ControleDeentradas keeps its lowercase e as written. Because identifiers are
            ' case-insensitive, that spelling has no bearing on which property is read.
            If .FlPermitidoRelControleDeentradas <> Me.FlPermitidoRelControleDeentradas Then Return False
            If .FlPermitidoRelCuponsFiscais <> Me.FlPermitidoRelCuponsFiscais Then Return False
            If .FlPermitidoRelDespesas <> Me.FlPermitidoRelDespesas Then Return False
            If .FlPermitidoRelEstoque <> Me.FlPermitidoRelEstoque Then Return False
            If .FlPermitidoRelEstoqueDeCombustiveis <> Me.FlPermitidoRelEstoqueDeCombustiveis Then Return False
            If .FlPermitidoRelFaturamento <> Me.FlPermitidoRelFaturamento Then Return False
            If .FlPermitidoRelHistoricoPrecosCombustiveis <> Me.FlPermitidoRelHistoricoPrecosCombustiveis Then Return False
            If .FlPermitidoRelInadimplencia <> Me.FlPermitidoRelInadimplencia Then Return False
            If .FlPermitidoRelLMC <> Me.FlPermitidoRelLMC Then Return False
            If .FlPermitidoRelMovimentoDeCombustiveis <> Me.FlPermitidoRelMovimentoDeCombustiveis Then Return False

            If .FlPermitidoRelNotasDeEntrada <> Me.FlPermitidoRelNotasDeEntrada Then Return False
            If .FlPermitidoRelNotasDeSaida <> Me.FlPermitidoRelNotasDeSaida Then Return False
            If .FlPermitidoRelPagamentos <> Me.FlPermitidoRelPagamentos Then Return False
            If .FlPermitidoRelPrecoNegociado <> Me.FlPermitidoRelPrecoNegociado Then Return False
            If .FlPermitidoRelPrecos <> Me.FlPermitidoRelPrecos Then Return False
            If .FlPermitidoRelPrecoVendaMargem <> Me.FlPermitidoRelPrecoVendaMargem Then Return False
            If .FlPermitidoRelRecebimentoVendas <> Me.FlPermitidoRelRecebimentoVendas Then Return False
            If .FlPermitidoRelSugestaoDeCompra <> Me.FlPermitidoRelSugestaoDeCompra Then Return False
            If .FlPermitidoRelVeiculos <> Me.FlPermitidoRelVeiculos Then Return False
            If .FlPermitidoRelVendas <> Me.FlPermitidoRelVendas Then Return False
            ' FlRBalanceteI closes the alphabetical Fl run. The FlMEntregador flags checked much
            ' later fall outside it, so alphabetical position is not a reliable guide to whether a
            ' property is already listed.
            If .FlRBalanceteI <> Me.FlRBalanceteI Then Return False
            ' The Ic-prefixed fields follow the same rule as the Fl-prefixed ones. Each is
            ' compared on its own, and the naming style has no bearing on the result.
            If .IcAlterarCaixaGeral <> Me.IcAlterarCaixaGeral Then Return False
            ' The CaixaGeral and CartaFrete permissions are interleaved and sorted by action verb
            ' rather than grouped by subject. Reordering lines inside this block would not change
            ' the result.
            If .IcAlterarCartaFrete <> Me.IcAlterarCartaFrete Then Return False
            If .IcConsultarCaixaGeral <> Me.IcConsultarCaixaGeral Then Return False
            If .IcConsultarCartaFrete <> Me.IcConsultarCartaFrete Then Return False
            If .IcDefinirLimiteCredito <> Me.IcDefinirLimiteCredito Then Return False
            If .IcExcluirCaixaGeral <> Me.IcExcluirCaixaGeral Then Return False
            If .IcExcluirCartaFrete <> Me.IcExcluirCartaFrete Then Return False
            If .IcIncluirCaixaGeral <> Me.IcIncluirCaixaGeral Then Return False
            If .IcIncluirCartaFrete <> Me.IcIncluirCartaFrete Then Return False

            If .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom <> Me.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom Then Return False
            If .IcPermitidoConciliarBanco <> Me.IcPermitidoConciliarBanco Then Return False
            If .IcPermitidoConciliarCaixaGeral <> Me.IcPermitidoConciliarCaixaGeral Then Return False
            If .IcPermitidoCorrigirValorDasSangrias <> Me.IcPermitidoCorrigirValorDasSangrias Then Return False
            If .IcPermitidoDesconciliarBanco <> Me.IcPermitidoDesconciliarBanco Then Return False
            If .IcPermitidoDesconciliarCaixaGeral <> Me.IcPermitidoDesconciliarCaixaGeral Then Return False
            If .IcPermitidoVisualizarEstoqueNoInventario <> Me.IcPermitidoVisualizarEstoqueNoInventario Then Return False
            ' IcPermitir and IcPermitido are different words, not a casing variant, so these lines
            ' read properties separate from the IcPermitido ones above.
            If .IcPermitirConciliarTanques <> Me.IcPermitirConciliarTanques Then Return False
            If .IcPermitirLancarOutrosDebitosEOutrosCreditos <> Me.IcPermitirLancarOutrosDebitosEOutrosCreditos Then Return False
            If .IcPermitirTransferirEmbalagem <> Me.IcPermitirTransferirEmbalagem Then Return False
            If .IcPermitirVerAbastecimentoOutrosNoPDV <> Me.IcPermitirVerAbastecimentoOutrosNoPDV Then Return False
            ' The sync marker is part of the comparison. Two records with identical access
            ' settings but a different sync state are reported as different.
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            ' The user name takes part in equality. Renaming a user with no permission change
            ' still makes the two instances compare unequal.
            If .NmUsuario <> Me.NmUsuario Then Return False
            ' The access level and the two discount limits are compared exactly, with no tolerance
            ' or range check. A limit changed by any amount, however small, counts as a change.
            If .NoNivelAcessoUsuario <> Me.NoNivelAcessoUsuario Then Return False
            If .TxMaximoDescontoCF <> Me.TxMaximoDescontoCF Then Return False
            If .TxMaximoDescontoItemCF <> Me.TxMaximoDescontoItemCF Then Return False
            ' This flag follows the discount limits instead of sitting with the other IcPermitido
            ' flags. Searching only the alphabetical block for it would miss it.
            If .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv <> Me.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv Then Return False
            ' These four flags are listed in C, E, I, A order rather than A, C, E, I. The order
            ' has no effect on the result.
            If .FlMEntregadorC <> Me.FlMEntregadorC Then Return False
            If .FlMEntregadorE <> Me.FlMEntregadorE Then Return False
            If .FlMEntregadorI <> Me.FlMEntregadorI Then Return False
            If .FlMEntregadorA <> Me.FlMEntregadorA Then Return False
            ' IcAndamentoPedido and IcParametroFidelidade are single flags with no lettered
            ' siblings in this list.
            If .IcAndamentoPedido <> Me.IcAndamentoPedido Then Return False
            If .IcParametroFidelidade <> Me.IcParametroFidelidade Then Return False
            ' From here each group runs I, A, C, E. Like the other orderings in this method, this
            ' only changes which mismatch is met first.
            If .IcRegraPontuacaoI <> Me.IcRegraPontuacaoI Then Return False
            If .IcRegraPontuacaoA <> Me.IcRegraPontuacaoA Then Return False
            If .IcRegraPontuacaoC <> Me.IcRegraPontuacaoC Then Return False
            If .IcRegraPontuacaoE <> Me.IcRegraPontuacaoE Then Return False
            If .IcClienteFidelidadeI <> Me.IcClienteFidelidadeI Then Return False
            If .IcClienteFidelidadeA <> Me.IcClienteFidelidadeA Then Return False
            If .IcClienteFidelidadeC <> Me.IcClienteFidelidadeC Then Return False
            If .IcClienteFidelidadeE <> Me.IcClienteFidelidadeE Then Return False
            If .IcEtiquetaRFIDI <> Me.IcEtiquetaRFIDI Then Return False
            If .IcEtiquetaRFIDA <> Me.IcEtiquetaRFIDA Then Return False
            If .IcEtiquetaRFIDC <> Me.IcEtiquetaRFIDC Then Return False
            If .IcEtiquetaRFIDE <> Me.IcEtiquetaRFIDE Then Return False
            If .IcPontosFidelidadeI <> Me.IcPontosFidelidadeI Then Return False
            If .IcPontosFidelidadeA <> Me.IcPontosFidelidadeA Then Return False
            If .IcPontosFidelidadeC <> Me.IcPontosFidelidadeC Then Return False
            If .IcPontosFidelidadeE <> Me.IcPontosFidelidadeE Then Return False
            If .IcResgateFidelidadeI <> Me.IcResgateFidelidadeI Then Return False
            If .IcResgateFidelidadeA <> Me.IcResgateFidelidadeA Then Return False
            If .IcResgateFidelidadeC <> Me.IcResgateFidelidadeC Then Return False
            If .IcResgateFidelidadeE <> Me.IcResgateFidelidadeE Then Return False
            If .IcBrindeI <> Me.IcBrindeI Then Return False
            If .IcBrindeA <> Me.IcBrindeA Then Return False
            If .IcBrindeC <> Me.IcBrindeC Then Return False
            ' Worked case: if two instances differ only in IcBrindeE, every earlier check passes
            ' and the call returns False on this line without reading DsVariavelDeAmbiente or
            ' anything after it.
            If .IcBrindeE <> Me.IcBrindeE Then Return False
            ' The environment-variable text also takes part in the comparison. For string
            ' operands, Visual Basic's <> treats Nothing and an empty string as equal. It also
            ' follows the file's Option Compare setting, so whether letter case matters depends on
            ' that option.
            If .DsVariavelDeAmbiente <> Me.DsVariavelDeAmbiente Then Return False
            ' IcAbastecimentoC appears only with a C suffix, as do IcEstoqueC, IcHaverC and
            ' several others below, so it is the single value compared for that stem.
            If .IcAbastecimentoC <> Me.IcAbastecimentoC Then Return False
            If .IcAdquirenteA <> Me.IcAdquirenteA Then Return False
            If .IcAdquirenteC <> Me.IcAdquirenteC Then Return False
            If .IcAdquirenteE <> Me.IcAdquirenteE Then Return False
            If .IcAdquirenteI <> Me.IcAdquirenteI Then Return False
            If .IcChequeTrocoA <> Me.IcChequeTrocoA Then Return False
            If .IcChequeTrocoC <> Me.IcChequeTrocoC Then Return False
            If .IcChequeTrocoE <> Me.IcChequeTrocoE Then Return False
            If .IcChequeTrocoI <> Me.IcChequeTrocoI Then Return False
            ' Only the A and C forms of IcConciliacaoCartao are compared, and the same holds for
            ' IcGradeComissao below.
            If .IcConciliacaoCartaoA <> Me.IcConciliacaoCartaoA Then Return False
            If .IcConciliacaoCartaoC <> Me.IcConciliacaoCartaoC Then Return False
            If .IcCtrcA <> Me.IcCtrcA Then Return False
            If .IcCtrcC <> Me.IcCtrcC Then Return False
            If .IcCtrcE <> Me.IcCtrcE Then Return False
            If .IcCtrcI <> Me.IcCtrcI Then Return False
            If .IcDepositoA <> Me.IcDepositoA Then Return False
            If .IcDepositoC <> Me.IcDepositoC Then Return False
            If .IcDepositoE <> Me.IcDepositoE Then Return False
            If .IcDepositoI <> Me.IcDepositoI Then Return False
            If .IcEstoqueC <> Me.IcEstoqueC Then Return False
            If .IcEventoFolhaPagamentoA <> Me.IcEventoFolhaPagamentoA Then Return False
            If .IcEventoFolhaPagamentoC <> Me.IcEventoFolhaPagamentoC Then Return False
            If .IcEventoFolhaPagamentoE <> Me.IcEventoFolhaPagamentoE Then Return False
            If .IcEventoFolhaPagamentoI <> Me.IcEventoFolhaPagamentoI Then Return False
            ' IcExportacaoArquivoFiscal and IcInformacoesGerenciaisEResultado carry no suffix
            ' letter and are compared as single values.
            If .IcExportacaoArquivoFiscal <> Me.IcExportacaoArquivoFiscal Then Return False
            If .IcFolhaPagamentoA <> Me.IcFolhaPagamentoA Then Return False
            If .IcFolhaPagamentoC <> Me.IcFolhaPagamentoC Then Return False
            If .IcFolhaPagamentoE <> Me.IcFolhaPagamentoE Then Return False
            If .IcFolhaPagamentoI <> Me.IcFolhaPagamentoI Then Return False
            If .IcGradeComissaoA <> Me.IcGradeComissaoA Then Return False
            If .IcGradeComissaoC <> Me.IcGradeComissaoC Then Return False
            If .IcHaverC <> Me.IcHaverC Then Return False
            If .IcInadimplenciaC <> Me.IcInadimplenciaC Then Return False
            If .IcInformacoesGerenciaisEResultado <> Me.IcInformacoesGerenciaisEResultado Then Return False
            If .IcLancamentoPontoProgramaFidelidadeA <> Me.IcLancamentoPontoProgramaFidelidadeA Then Return False
            If .IcLancamentoPontoProgramaFidelidadeC <> Me.IcLancamentoPontoProgramaFidelidadeC Then Return False
            If .IcLancamentoPontoProgramaFidelidadeE <> Me.IcLancamentoPontoProgramaFidelidadeE Then Return False
            If .IcLancamentoPontoProgramaFidelidadeI <> Me.IcLancamentoPontoProgramaFidelidadeI Then Return False
            If .IcMovimentoCombustivelC <> Me.IcMovimentoCombustivelC Then Return False
            If .IcNegociacaoPrecoA <> Me.IcNegociacaoPrecoA Then Return False
            If .IcNegociacaoPrecoC <> Me.IcNegociacaoPrecoC Then Return False
            If .IcNegociacaoPrecoE <> Me.IcNegociacaoPrecoE Then Return False
            If .IcNegociacaoPrecoI <> Me.IcNegociacaoPrecoI Then Return False
            If .IcPagamentoC <> Me.IcPagamentoC Then Return False
            If .IcPrecoC <> Me.IcPrecoC Then Return False
            If .IcRecebimentoC <> Me.IcRecebimentoC Then Return False
            If .IcReceitaA <> Me.IcReceitaA Then Return False
            If .IcReceitaC <> Me.IcReceitaC Then Return False
            If .IcReceitaE <> Me.IcReceitaE Then Return False
            If .IcReceitaI <> Me.IcReceitaI Then Return False
            If .IcResgateChequeA <> Me.IcResgateChequeA Then Return False
            If .IcResgateChequeC <> Me.IcResgateChequeC Then Return False
            If .IcResgateChequeE <> Me.IcResgateChequeE Then Return False
            If .IcResgateChequeI <> Me.IcResgateChequeI Then Return False
            ' IcResultadoC is distinct from IcInformacoesGerenciaisEResultado. Sharing a word
            ' links neither the properties nor their checks.
            If .IcResultadoC <> Me.IcResultadoC Then Return False
            If .IcSaqueA <> Me.IcSaqueA Then Return False
            If .IcSaqueC <> Me.IcSaqueC Then Return False
            If .IcSaqueE <> Me.IcSaqueE Then Return False
            If .IcSaqueI <> Me.IcSaqueI Then Return False
            ' The card-closing permissions are named by action rather than by suffix letter, but
            ' each is compared the same way as the grouped flags.
            If .IcIncluirFechamentoCartao <> Me.IcIncluirFechamentoCartao Then Return False
            If .IcAlterarFechamentoCartao <> Me.IcAlterarFechamentoCartao Then Return False
            If .IcConsultarFechamentoCartao <> Me.IcConsultarFechamentoCartao Then Return False
            If .IcExcluirFechamentoCartao <> Me.IcExcluirFechamentoCartao Then Return False
            ' The day limit is compared as a plain value. Any difference, including zero against a
            ' positive number, counts as a change.
            If .QtMaximoDiasPermitidoGerarNfeDeNfce <> Me.QtMaximoDiasPermitidoGerarNfeDeNfce Then Return False
            ' The three Nfce actions are separate permissions. A match on IcCancelarNfce says
            ' nothing about IcExcluirItemDeNfce or IcInutilizarNfce, and each can end the call on
            ' its own.
            If .IcExcluirItemDeNfce <> Me.IcExcluirItemDeNfce Then Return False
            If .IcCancelarNfce <> Me.IcCancelarNfce Then Return False
            If .IcInutilizarNfce <> Me.IcInutilizarNfce Then Return False
            ' This is the last property read. A new check must go above the Return True that
            ' follows, because a line placed after it inside the With block would never run.
            If .IcPermitidoInformarDataAberturaCaixaNoGerencial <> Me.IcPermitidoInformarDataAberturaCaixaNoGerencial Then Return False

            ' Reached only when none of the checks above found a difference.
            Return True
        End With

    End Function

#End Region

#End Region

End Class
