' Saves, updates, deletes and compares one user record through an IUsuarioDAL that FabricaDeDados
' builds again on each call, always passing this object's BDados. _salvar picks insert or update
' from NoEdicaoObjeto; when that mode is neither inclusion nor alteration, it asks the DAL whether
' the CdPessoaUsuaria/CdUsuario pair already exists. _incluir fills in CdUsuario when it is zero,
' validates, then hands the whole object to the DAL. _alterar validates and writes only when
' _registroFoiAlterado finds a difference. That check builds a copy with _clonarObjeto, refreshes
' the copy with _consultar and compares it to Me, so Me's unsaved values are never overwritten.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.DesktopFacade
Imports BriviLio.Valor.DomainFacade

Partial Public Class UsuarioBO


#Region " _ Transporte _ "

    ''' <summary>
    ''' Salva o registro na tabela, incluindo ou alterando conforme o caso.
    ''' </summary>
    Friend Sub _salvar()
        ' Each public step below rethrows whatever it catches, so validation and DAL errors reach
        ' the caller of _salvar unchanged in type.
        Try
            ' In inclusion mode no existence check is made, so a key that is already stored goes
            ' straight to the DAL insert and its outcome depends on the DAL and database.
            If NoEdicaoObjeto = TipoEdicao.tpInclusão Then
                Call _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.tpAlteração Then
                ' In alteration mode the update path runs even if the row is gone; _alterar then
                ' reloads a copy for comparison before any write.
                Call _alterar()
            Else
                ' Any other edit mode falls back to the database. For example, with
                ' CdPessoaUsuaria 1 and CdUsuario 5, a stored row sends the call to _alterar and a
                ' missing one to _incluir.
                Dim odUsuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
                ' The check uses both key parts. When CdUsuario is still 0 and no row matches,
                ' _incluir runs and assigns the identifier there.
                If odUsuarioDAL._existe(BDados, CdPessoaUsuaria, CdUsuario) = True Then
                    ' The DAL instance created for the check is not passed on; _alterar builds its
                    ' own.
                    Call _alterar()
                Else
                    ' The return value of _incluir is dropped here, but the assigned identifier
                    ' remains in CdUsuario on this object.
                    Call _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Insere um novo registro na tabela
    ''' </summary>
    ''' <returns>Identificador do usuário</returns>
    Friend Function _incluir() As Integer
        Try
            ' The same DAL instance serves both the identifier lookup and the insert that follows.
            Dim odUsuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
            ' The identifier is fetched only when CdUsuario is 0, so a caller that sets a nonzero
            ' key keeps it, and a key fetched here stays on the object even if validation then
            ' fails.
            If CdUsuario = 0 Then CdUsuario = _consultarIdentificadorUsuario(odUsuarioDAL)
            ' Validation runs after the key is set, so _validar sees the final CdUsuario. If it
            ' throws, the DAL insert never runs.
            Call _validar()
            ' The DAL receives Me, so every property value at this point is what gets inserted.
            Call odUsuarioDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' The return value is CdUsuario whether it was generated above or supplied by the caller.
        Return CdUsuario
    End Function

    ''' <summary>
    ''' Altera um registro na tabela.
    ''' </summary>
    ''' <returns>Código do usuário.</returns>
    Friend Function _alterar()
        Try
            ' Validation comes before the change check, so invalid data throws even when nothing
            ' differs from the stored row.
            Call _validar()
            Dim odUsuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
            ' An unchanged record causes no write, which costs one extra read through
            ' _registroFoiAlterado on every update.
            If _registroFoiAlterado() = True Then
                ' Like the insert, the update passes the whole object, so the DAL reads every
                ' value from Me.
                Call odUsuarioDAL._alterar(BDados, Me)
            End If
            ' No return type is declared, so the Integer key comes back as Object, and it is
            ' returned whether or not a write happened.
            Return CdUsuario
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Exclui um registro na tabela.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim odUsuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
            ' Deletion goes only by the key pair. Nothing here validates the record or checks that
            ' it exists first.
            Call odUsuarioDAL._excluir(BDados, CdPessoaUsuaria, CdUsuario)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o registro foi alterado.
    ''' </summary>
    ''' <returns>True, caso tenha sido ou False.</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries the same BDados and keys, so refreshing the copy leaves Me's pending
        ' edits in place for the comparison.
        Dim odtUsuarioAtual As UsuarioBO = _clonarObjeto()
        ' After this call the copy is expected to hold the stored values. Any property that
        ' _consultar does not set keeps the value copied from Me and so can never show up as a
        ' difference.
        Call odtUsuarioAtual._consultar()
        ' The result is the inverse of equality: True means at least one compared value differs
        ' from what was loaded, and that triggers the DAL update in _alterar.
        _registroFoiAlterado = Not _objetoEIgual(odtUsuarioAtual)
    End Function

    ''' <summary>
    ''' Clona o objeto.
    ''' </summary>
    ''' <returns>Objeto clonado.</returns>
    Friend Function _clonarObjeto() As UsuarioBO

        ' The copy is built on the same BDados handle as this object, so its reads go to the same
        ' database as the save that follows.
        _clonarObjeto = New UsuarioBO(BDados)
        ' The copy is made property by property. A property added to the class but not listed here
        ' keeps the constructor's value on the copy.
        With _clonarObjeto
            .CdFuncionario = CdFuncionario
            ' Both key parts are copied first in effect, since _consultar on the copy needs them
            ' to find the row to compare against.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdUsuario = CdUsuario
            ' The password value is copied as stored, with no transformation, so the comparison
            ' sees the same form that Me holds.
            .DsCriptoSenha = DsCriptoSenha
            .FlDescontoAbastecimento = FlDescontoAbastecimento
            .FlCBancosA = FlCBancosA
            ' Visual Basic identifiers ignore case, so FlcBancosC here names the same property
            ' that other spellings like FlCBancosC would.
            .FlcBancosC = FlcBancosC
            .FlcBancosE = FlcBancosE
            .FlCBancosI = FlCBancosI

            .FlCBicosA = FlCBicosA
            .FlCBicosC = FlCBicosC
            .FlCBicosE = FlCBicosE
            .FlCBicosI = FlCBicosI

            .FlcCarCobA = FlcCarCobA
            .FlcCarCobC = FlcCarCobC
            .FlcCarCobE = FlcCarCobE
            .FlcCarCobI = FlcCarCobI

            .FlCCartaoA = FlCCartaoA
            .FlCCartaoC = FlCCartaoC
            .FlCCartaoE = FlCCartaoE
            .FlCCartaoI = FlCCartaoI

            .FlCClienteA = FlCClienteA
            .FlCClienteC = FlCClienteC
            .FlCClienteE = FlCClienteE
            .FlCClienteI = FlCClienteI

            ' Single flags that do not follow the four-letter suffix pattern are copied one by one
            ' and need their own lines when new ones are added.
            .FlcClienteCobBloqI = FlcClienteCobBloqI
            .FlcClienteComI = FlcClienteComI
            .FlCClienteCredI = FlCClienteCredI
            .FlCClienteLibCreditoI = FlCClienteLibCreditoI
            .FlCClienteLibVendaCupomAssinadoI = FlCClienteLibVendaCupomAssinadoI

            .FlCConBanA = FlCConBanA
            .FlCConBanC = FlCConBanC
            .FlCConBanE = FlCConBanE
            .FlCConBanI = FlCConBanI

            ' Standalone flags between groups are just as much part of the copy as the grouped
            ' ones, and leaving one out would make it drop out of the comparison.
            .FlcCondEspecialPrecoU = FlcCondEspecialPrecoU

            .FlCFornecedorA = FlCFornecedorA
            .FlCFornecedorC = FlCFornecedorC
            .FlCFornecedorE = FlCFornecedorE
            .FlCFornecedorI = FlCFornecedorI

            .FlCFuncionarioA = FlCFuncionarioA
            .FlCFuncionarioC = FlCFuncionarioC
            .FlCFuncionarioE = FlCFuncionarioE
            .FlCFuncionarioI = FlCFuncionarioI

            .FlCLiberarLimiteCreditoAcimaValorPadraoI = FlCLiberarLimiteCreditoAcimaValorPadraoI

            .FlCPonVenA = FlCPonVenA
            .FlCPonVenC = FlCPonVenC
            .FlCPonVenE = FlCPonVenE
            .FlCPonVenI = FlCPonVenI

            .FlCProdutosA = FlCProdutosA
            .FlCProdutosC = FlCProdutosC
            .FlCProdutosE = FlCProdutosE
            .FlCProdutosI = FlCProdutosI

            .FlCSecoesA = FlCSecoesA
            .FlCSecoesC = FlCSecoesC
            .FlCSecoesE = FlCSecoesE
            .FlCSecoesI = FlCSecoesI

            .FlCUsuariosA = FlCUsuariosA
            .FlCUsuariosC = FlCUsuariosC
            .FlCUsuariosE = FlCUsuariosE
            .FlCUsuariosI = FlCUsuariosI

            .FlCVeiculosA = FlCVeiculosA
            .FlCVeiculosC = FlCVeiculosC
            .FlCVeiculosE = FlCVeiculosE
            .FlCVeiculosI = FlCVeiculosI

            .FlEFaturamentoU = FlEFaturamentoU

            .FlEFecDiarioA = FlEFecDiarioA
            .FlEFecDiarioC = FlEFecDiarioC
            .FlEFecDiarioE = FlEFecDiarioE
            .FlEFecDiarioI = FlEFecDiarioI

            .FlmCaixaConferenciaU = FlmCaixaConferenciaU

            .FlMCobrancasA = FlMCobrancasA
            .FlMCobrancasC = FlMCobrancasC
            .FlMCobrancasE = FlMCobrancasE
            .FlMCobrancasI = FlMCobrancasI

            .FlMColetaDeSangriaA = FlMColetaDeSangriaA
            .FlMColetaDeSangriaC = FlMColetaDeSangriaC
            .FlMColetaDeSangriaE = FlMColetaDeSangriaE
            ' The lower-case flMColetaDeSangriaI on the left is the same property as
            ' FlMColetaDeSangriaI, because the language ignores case in names.
            .flMColetaDeSangriaI = FlMColetaDeSangriaI

            .FlMConCorA = FlMConCorA
            .FlMConCorC = FlMConCorC
            .FlMConCorE = FlMConCorE
            .FlMConCorI = FlMConCorI

            .FlMConferenciaDeColetaDeSangriaA = FlMConferenciaDeColetaDeSangriaA
            .FlMConferenciaDeColetaDeSangriaC = FlMConferenciaDeColetaDeSangriaC
            .FlMConferenciaDeColetaDeSangriaE = FlMConferenciaDeColetaDeSangriaE
            .FlMConferenciaDeColetaDeSangriaI = FlMConferenciaDeColetaDeSangriaI

            .FlMConPagA = FlMConPagA
            .FlMConPagC = FlMConPagC
            .FlMConPagE = FlMConPagE
            .FlMConPagI = FlMConPagI

            .FlMContasAPagarA = FlMContasAPagarA
            .FlMContasAPagarC = FlMContasAPagarC
            .FlMContasAPagarE = FlMContasAPagarE
            .FlMContasAPagarI = FlMContasAPagarI

            .FlMContasReceberLibJurosI = FlMContasReceberLibJurosI

            .FlMCupomFiscalA = FlMCupomFiscalA
            .FlMCupomFiscalC = FlMCupomFiscalC
            .FlMCupomFiscalE = FlMCupomFiscalE
            .FlMCupomFiscalI = FlMCupomFiscalI

            .FlMDespesasA = FlMDespesasA
            .FlMDespesasC = FlMDespesasC
            .FlMDespesasE = FlMDespesasE
            .FlMDespesasI = FlMDespesasI

            .FlMEmprestimoA = FlMEmprestimoA
            .FlMEmprestimoC = FlMEmprestimoC
            .FlMEmprestimoE = FlMEmprestimoE
            .FlMEmprestimoI = FlMEmprestimoI

            .FlMFecCaiA = FlMFecCaiA
            .FlMFecCaiC = FlMFecCaiC
            .FlMFecCaiE = FlMFecCaiE
            .FlMFecCaiI = FlMFecCaiI

            .FlMInventarioDeEstoqueA = FlMInventarioDeEstoqueA
            .FlMInventarioDeEstoqueC = FlMInventarioDeEstoqueC
            .FlMInventarioDeEstoqueE = FlMInventarioDeEstoqueE
            .FlMInventarioDeEstoqueI = FlMInventarioDeEstoqueI

            .FlMLanBanA = FlMLanBanA
            .FlMLanBanC = FlMLanBanC
            .FlMLanBanE = FlMLanBanE
            .FlMLanBanI = FlMLanBanI

            ' This flag and the other suffix-less names below are copied with no special handling.
            .FlMLiberarChequeRestricao = FlMLiberarChequeRestricao

            .FlMNotaEntradaA = FlMNotaEntradaA
            .FlMNotaEntradaC = FlMNotaEntradaC
            .FlMNotaEntradaE = FlMNotaEntradaE
            .FlMNotaEntradaI = FlMNotaEntradaI

            .FlMNotaSaidaA = FlMNotaSaidaA
            .FlMNotaSaidaC = FlMNotaSaidaC
            .FlMNotaSaidaE = FlMNotaSaidaE
            .FlMNotaSaidaI = FlMNotaSaidaI

            .FlMOSA = FlMOSA
            .FlMOSC = FlMOSC
            .FlMOSE = FlMOSE
            .FlMOSI = FlMOSI

            .FlMPagamentosI = FlMPagamentosI
            .FlMPermitidoAfericoes = FlMPermitidoAfericoes
            .FlMPosFinI = FlMPosFinI

            .FlMTraEstA = FlMTraEstA
            .FlMTraEstC = FlMTraEstC
            .FlMTraEstE = FlMTraEstE
            .FlMTraEstI = FlMTraEstI

            ' The report permission flags form a long flat list. Each needs its own assignment, or
            ' the copy keeps the constructor's value for it.
            .FlPermitidoRelAbastecimentos = FlPermitidoRelAbastecimentos
            .FlPermitidoRelAfericoes = FlPermitidoRelAfericoes
            .FlPermitidoRelCaixaGeral = FlPermitidoRelCaixaGeral
            .FlPermitidoRelCaixasVendasRecebimentos = FlPermitidoRelCaixasVendasRecebimentos
            .FlPermitidoRelCapitalDeGiro = FlPermitidoRelCapitalDeGiro
            .FlPermitidoRelCheques = FlPermitidoRelCheques
            .FlPermitidoRelClientes = FlPermitidoRelClientes
            .FlPermitidoRelCompras = FlPermitidoRelCompras
            .FlPermitidoRelConciliacaoDosTanques = FlPermitidoRelConciliacaoDosTanques
            .FlPermitidoRelContasAPagar = FlPermitidoRelContasAPagar
            .FlPermitidoRelContasAReceber = FlPermitidoRelContasAReceber
            .FlPermitidoRelControleDeentradas = FlPermitidoRelControleDeentradas
            .FlPermitidoRelCuponsFiscais = FlPermitidoRelCuponsFiscais
            .FlPermitidoRelDespesas = FlPermitidoRelDespesas
            .FlPermitidoRelEstoque = FlPermitidoRelEstoque
            .FlPermitidoRelEstoqueDeCombustiveis = FlPermitidoRelEstoqueDeCombustiveis
            .FlPermitidoRelFaturamento = FlPermitidoRelFaturamento
            .FlPermitidoRelHistoricoPrecosCombustiveis = FlPermitidoRelHistoricoPrecosCombustiveis
            .FlPermitidoRelInadimplencia = FlPermitidoRelInadimplencia
            .FlPermitidoRelLMC = FlPermitidoRelLMC
            .FlPermitidoRelMovimentoDeCombustiveis = FlPermitidoRelMovimentoDeCombustiveis
            .FlPermitidoRelNotasDeEntrada = FlPermitidoRelNotasDeEntrada
            .FlPermitidoRelNotasDeSaida = FlPermitidoRelNotasDeSaida
            .FlPermitidoRelPagamentos = FlPermitidoRelPagamentos
            .FlPermitidoRelPrecoNegociado = FlPermitidoRelPrecoNegociado
            .FlPermitidoRelPrecos = FlPermitidoRelPrecos
            .FlPermitidoRelPrecoVendaMargem = FlPermitidoRelPrecoVendaMargem
            .FlPermitidoRelRecebimentoVendas = FlPermitidoRelRecebimentoVendas
            .FlPermitidoRelSugestaoDeCompra = FlPermitidoRelSugestaoDeCompra
            .FlPermitidoRelVeiculos = FlPermitidoRelVeiculos
            .FlPermitidoRelVendas = FlPermitidoRelVendas

            .FlRBalanceteI = FlRBalanceteI

            ' The Ic-prefixed properties are copied the same way as the Fl ones, whatever their
            ' underlying types are.
            .IcAlterarCaixaGeral = IcAlterarCaixaGeral
            .IcAlterarCartaFrete = IcAlterarCartaFrete
            .IcConsultarCaixaGeral = IcConsultarCaixaGeral
            .IcConsultarCartaFrete = IcConsultarCartaFrete

            .IcDefinirLimiteCredito = IcDefinirLimiteCredito
            .IcExcluirCaixaGeral = IcExcluirCaixaGeral
            .IcExcluirCartaFrete = IcExcluirCartaFrete
            .IcIncluirCaixaGeral = IcIncluirCaixaGeral
            .IcIncluirCartaFrete = IcIncluirCartaFrete

            .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom
            .IcPermitidoConciliarBanco = IcPermitidoConciliarBanco
            .IcPermitidoConciliarCaixaGeral = IcPermitidoConciliarCaixaGeral
            .IcPermitidoCorrigirValorDasSangrias = IcPermitidoCorrigirValorDasSangrias
            .IcPermitidoDesconciliarBanco = IcPermitidoDesconciliarBanco
            .IcPermitidoDesconciliarCaixaGeral = IcPermitidoDesconciliarCaixaGeral
            .IcPermitidoVisualizarEstoqueNoInventario = IcPermitidoVisualizarEstoqueNoInventario
            .IcPermitirConciliarTanques = IcPermitirConciliarTanques
            .IcPermitirLancarOutrosDebitosEOutrosCreditos = IcPermitirLancarOutrosDebitosEOutrosCreditos
            .IcPermitirTransferirEmbalagem = IcPermitirTransferirEmbalagem
            .IcPermitirVerAbastecimentoOutrosNoPDV = IcPermitirVerAbastecimentoOutrosNoPDV

            ' IcSincronizado is copied along with the rest, so it takes part in the comparison
            ' made by _objetoEIgual.
            .IcSincronizado = IcSincronizado
            ' The user name and access level are copied too, so changing either one counts as a
            ' change to the record.
            .NmUsuario = NmUsuario
            .NoNivelAcessoUsuario = NoNivelAcessoUsuario

            ' The discount rate limits are numeric and are copied as they are, with no rounding or
            ' range check at this step.
            .TxMaximoDescontoCF = TxMaximoDescontoCF
            .TxMaximoDescontoItemCF = TxMaximoDescontoItemCF

            .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv

            ' The order within a group does not matter here; this group lists C, E, I, A, unlike
            ' the others.
            .FlMEntregadorC = FlMEntregadorC
            .FlMEntregadorE = FlMEntregadorE
            .FlMEntregadorI = FlMEntregadorI
            .FlMEntregadorA = FlMEntregadorA

            .IcAndamentoPedido = IcAndamentoPedido
            .IcParametroFidelidade = IcParametroFidelidade

            .IcRegraPontuacaoI = IcRegraPontuacaoI
            .IcRegraPontuacaoA = IcRegraPontuacaoA
            .IcRegraPontuacaoC = IcRegraPontuacaoC
            .IcRegraPontuacaoE = IcRegraPontuacaoE

            .IcClienteFidelidadeI = IcClienteFidelidadeI
            .IcClienteFidelidadeA = IcClienteFidelidadeA
            .IcClienteFidelidadeC = IcClienteFidelidadeC
            .IcClienteFidelidadeE = IcClienteFidelidadeE

            .IcEtiquetaRFIDI = IcEtiquetaRFIDI
            .IcEtiquetaRFIDA = IcEtiquetaRFIDA
            .IcEtiquetaRFIDC = IcEtiquetaRFIDC
            .IcEtiquetaRFIDE = IcEtiquetaRFIDE

            .IcPontosFidelidadeI = IcPontosFidelidadeI
            .IcPontosFidelidadeA = IcPontosFidelidadeA
            .IcPontosFidelidadeC = IcPontosFidelidadeC
            .IcPontosFidelidadeE = IcPontosFidelidadeE

            .IcResgateFidelidadeI = IcResgateFidelidadeI
            .IcResgateFidelidadeA = IcResgateFidelidadeA
            .IcResgateFidelidadeC = IcResgateFidelidadeC
            .IcResgateFidelidadeE = IcResgateFidelidadeE

            .IcBrindeI = IcBrindeI
            .IcBrindeA = IcBrindeA
            .IcBrindeC = IcBrindeC
            .IcBrindeE = IcBrindeE

            ' This text value is copied as it is and takes part in the change comparison like the
            ' flags do.
            .DsVariavelDeAmbiente = DsVariavelDeAmbiente

            .IcAbastecimentoC = IcAbastecimentoC
            .IcAdquirenteA = IcAdquirenteA
            .IcAdquirenteC = IcAdquirenteC
            .IcAdquirenteE = IcAdquirenteE
            .IcAdquirenteI = IcAdquirenteI
            .IcChequeTrocoA = IcChequeTrocoA
            .IcChequeTrocoC = IcChequeTrocoC
            .IcChequeTrocoE = IcChequeTrocoE
            .IcChequeTrocoI = IcChequeTrocoI
            .IcConciliacaoCartaoA = IcConciliacaoCartaoA
            .IcConciliacaoCartaoC = IcConciliacaoCartaoC
            .IcCtrcA = IcCtrcA
            .IcCtrcC = IcCtrcC
            .IcCtrcE = IcCtrcE
            .IcCtrcI = IcCtrcI
            .IcDepositoA = IcDepositoA
            .IcDepositoC = IcDepositoC
            .IcDepositoE = IcDepositoE
            .IcDepositoI = IcDepositoI
            .IcEstoqueC = IcEstoqueC
            .IcEventoFolhaPagamentoA = IcEventoFolhaPagamentoA
            .IcEventoFolhaPagamentoC = IcEventoFolhaPagamentoC
            .IcEventoFolhaPagamentoE = IcEventoFolhaPagamentoE
            .IcEventoFolhaPagamentoI = IcEventoFolhaPagamentoI
            .IcExportacaoArquivoFiscal = IcExportacaoArquivoFiscal
            .IcFolhaPagamentoA = IcFolhaPagamentoA
            .IcFolhaPagamentoC = IcFolhaPagamentoC
            .IcFolhaPagamentoE = IcFolhaPagamentoE
            .IcFolhaPagamentoI = IcFolhaPagamentoI
            .IcGradeComissaoA = IcGradeComissaoA
            .IcGradeComissaoC = IcGradeComissaoC
            .IcHaverC = IcHaverC
            .IcInadimplenciaC = IcInadimplenciaC
            .IcInformacoesGerenciaisEResultado = IcInformacoesGerenciaisEResultado
            .IcLancamentoPontoProgramaFidelidadeA = IcLancamentoPontoProgramaFidelidadeA
            .IcLancamentoPontoProgramaFidelidadeC = IcLancamentoPontoProgramaFidelidadeC
            .IcLancamentoPontoProgramaFidelidadeE = IcLancamentoPontoProgramaFidelidadeE
            .IcLancamentoPontoProgramaFidelidadeI = IcLancamentoPontoProgramaFidelidadeI
            .IcMovimentoCombustivelC = IcMovimentoCombustivelC
            .IcNegociacaoPrecoA = IcNegociacaoPrecoA
            .IcNegociacaoPrecoC = IcNegociacaoPrecoC
            .IcNegociacaoPrecoE = IcNegociacaoPrecoE
            .IcNegociacaoPrecoI = IcNegociacaoPrecoI
            .IcPagamentoC = IcPagamentoC
            .IcPrecoC = IcPrecoC
            .IcRecebimentoC = IcRecebimentoC
            .IcReceitaA = IcReceitaA
            .IcReceitaC = IcReceitaC
            .IcReceitaE = IcReceitaE
            .IcReceitaI = IcReceitaI
            .IcResgateChequeA = IcResgateChequeA
            .IcResgateChequeC = IcResgateChequeC
            .IcResgateChequeE = IcResgateChequeE
            .IcResgateChequeI = IcResgateChequeI
            .IcResultadoC = IcResultadoC
            .IcSaqueA = IcSaqueA
            .IcSaqueC = IcSaqueC
            .IcSaqueE = IcSaqueE
            .IcSaqueI = IcSaqueI

            ' The card closing permissions are written as four named properties rather than letter
            ' suffixes, but they are copied the same way.
            .IcIncluirFechamentoCartao = IcIncluirFechamentoCartao
            .IcAlterarFechamentoCartao = IcAlterarFechamentoCartao
            .IcConsultarFechamentoCartao = IcConsultarFechamentoCartao
            .IcExcluirFechamentoCartao = IcExcluirFechamentoCartao

            ' This numeric limit is copied unchanged; any range rule for it would live in
            ' _validar, not here.
            .QtMaximoDiasPermitidoGerarNfeDeNfce = QtMaximoDiasPermitidoGerarNfeDeNfce

            .IcExcluirItemDeNfce = IcExcluirItemDeNfce
            .IcCancelarNfce = IcCancelarNfce
            .IcInutilizarNfce = IcInutilizarNfce
            ' This is the last copied value. The function returns through its own name, so the
            ' filled-in copy is what callers receive.
            .IcPermitidoInformarDataAberturaCaixaNoGerencial = IcPermitidoInformarDataAberturaCaixaNoGerencial
        End With
    End Function

#End Region

End Class
