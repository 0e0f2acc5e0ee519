Imports System.Data.Common
Imports BriviLio.Valor.BancoDados
Imports BriviLio.Valor.Controlador

Partial Public Class EmpresaUsuariaBP

#Region " Métodos Privados "

  ''' <summary>
  ''' Returns one EmpresaUsuariaBO for each row the DAL returns for CdPessoaUsuaria, in the order
  ''' the reader yields them. The permission "Consultar" is checked before any database access.
  ''' When it is refused, ErroGenericoException is thrown and no query is made. CdPessoaUsuaria is
  ''' passed to the DAL unchanged. Its default 0S is a Short literal widened to Int32, so a call
  ''' without an argument sends 0, and the DAL decides which rows 0 selects. The result is never
  ''' Nothing: when there are no rows it is an empty list. Any failure, including a single column
  ''' that cannot be converted, throws instead of returning part of the rows. Each object is built
  ''' with BDados, the same value used for the query.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0S) As List(Of EmpresaUsuariaBO)

    ' Instanciando uma variável do tipo DAL.
    Dim dalEmpresaUsuaria As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL

    ' Inicialização de variável de retorno.
    Dim rdr As DbDataReader = Nothing
    ' Created before the Try so that a reader with no rows still yields an empty list rather
    ' than Nothing. Callers that take the first element must check Count first. The list is
    ' returned only after the loop has read every row, so the caller never receives it half
    ' filled.
    Dim colBO As New List(Of EmpresaUsuariaBO)

    ' The permission check is inside the Try, so a refusal also passes through the Finally
    ' block. At that point rdr is still Nothing, which is why the Finally tests for Nothing
    ' before calling Close; removing that test would turn every refusal into a
    ' NullReferenceException. Once the DAL has returned a reader, every way out of this block
    ' goes through the Finally and closes the reader. That covers both the normal end of the
    ' rows and an exception in the middle of a row. The reader must stay open until the loop
    ' ends, because each pass reads columns from the row it is on.
    Try

      ' Verificação de Acesso
      If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      ' Chamando o método do BancoDeDados.
      rdr = dalEmpresaUsuaria._consultar(BDados, CdPessoaUsuaria)

      ' Converter o resultado no objeto desejado.
      While rdr.Read

        ' Criando uma nova instância de EmpresaUsuariaBO.
        Dim bo As New EmpresaUsuariaBO(BDados)
        With bo
          'campos do tipo string

          If Not rdr("Cd_AtividadeEconomica") Is DBNull.Value Then .CdAtividadeEconomica = rdr("Cd_AtividadeEconomica") Else .CdAtividadeEconomica = String.Empty
          'campos do tipo string

          'campos do tipo Int32

          If Not rdr("Cd_BancoEmissaoBoleta") Is DBNull.Value Then .CdBancoEmissaoBoleta = rdr("Cd_BancoEmissaoBoleta") Else .CdBancoEmissaoBoleta = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_ContaContAcreFatura") Is DBNull.Value Then .CdContaContAcreFatura = rdr("Cd_ContaContAcreFatura") Else .CdContaContAcreFatura = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_ContaContDesFatura") Is DBNull.Value Then .CdContaContDesFatura = rdr("Cd_ContaContDesFatura") Else .CdContaContDesFatura = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_ContaContJurosRecebidos") Is DBNull.Value Then .CdContaContJurosRecebidos = rdr("Cd_ContaContJurosRecebidos") Else .CdContaContJurosRecebidos = 0
          'campos do tipo Int32

          'campos do tipo string

          If Not rdr("Cd_ContaGerencialEstoque") Is DBNull.Value Then .CdContaGerencialEstoque = rdr("Cd_ContaGerencialEstoque") Else .CdContaGerencialEstoque = String.Empty
          'campos do tipo string

          'campos do tipo Int32

          If Not rdr("Cd_ContaGerencialInadiplencia") Is DBNull.Value Then .CdContaGerencialInadiplencia = rdr("Cd_ContaGerencialInadiplencia") Else .CdContaGerencialInadiplencia = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_ContaGerencialTaxaVendaComCartao") Is DBNull.Value Then .CdContaGerencialTaxaVendaComCartao = rdr("Cd_ContaGerencialTaxaVendaComCartao") Else .CdContaGerencialTaxaVendaComCartao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_ContaPerdaEvaporacao") Is DBNull.Value Then .CdContaPerdaEvaporacao = rdr("Cd_ContaPerdaEvaporacao") Else .CdContaPerdaEvaporacao = 0
          'campos do tipo Int32

          'campos do tipo string

          If Not rdr("Cd_Crc") Is DBNull.Value Then .CdCrc = rdr("Cd_Crc") Else .CdCrc = String.Empty
          'campos do tipo string

          'campos do tipo Int32

          If Not rdr("Cd_FornecedorContador") Is DBNull.Value Then .CdFornecedorContador = rdr("Cd_FornecedorContador") Else .CdFornecedorContador = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_FornecedorEscritorioContabilidade") Is DBNull.Value Then .CdFornecedorEscritorioContabilidade = rdr("Cd_FornecedorEscritorioContabilidade") Else .CdFornecedorEscritorioContabilidade = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_GrupoClientePadrao") Is DBNull.Value Then .CdGrupoClientePadrao = rdr("Cd_GrupoClientePadrao") Else .CdGrupoClientePadrao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_OpcaoTributacaoReceitaFederal") Is DBNull.Value Then .NoOpcaoTributacaoReceitaFederal = rdr("No_OpcaoTributacaoReceitaFederal") Else .NoOpcaoTributacaoReceitaFederal = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_TipoContaAReceberFaturamentoCartaFrete") Is DBNull.Value Then .CdTipoContaAReceberFaturamentoCartaFrete = rdr("Cd_TipoContaAReceberFaturamentoCartaFrete") Else .CdTipoContaAReceberFaturamentoCartaFrete = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_TipoContaAReceberFaturamentoVale") Is DBNull.Value Then .CdTipoContaAReceberFaturamentoVale = rdr("Cd_TipoContaAReceberFaturamentoVale") Else .CdTipoContaAReceberFaturamentoVale = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Cd_TipoContaAReceberFaturamentoVendaCartao") Is DBNull.Value Then .CdTipoContaAReceberFaturamentoVendaCartao = rdr("Cd_TipoContaAReceberFaturamentoVendaCartao") Else .CdTipoContaAReceberFaturamentoVendaCartao = 0
          'campos do tipo Int32

          'campos do tipo Byte

          If Not rdr("Cd_TipoLanCCBancariaDeposito") Is DBNull.Value Then .CdTipoLanCCBancariaDeposito = rdr("Cd_TipoLanCCBancariaDeposito") Else .CdTipoLanCCBancariaDeposito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Cd_TipoNfFaturamento") Is DBNull.Value Then .CdTipoNfFaturamento = rdr("Cd_TipoNfFaturamento") Else .CdTipoNfFaturamento = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Int32

          If Not rdr("Cd_TipoRecebimentoChequeTroco") Is DBNull.Value Then .CdTipoRecebimentoChequeTroco = rdr("Cd_TipoRecebimentoChequeTroco") Else .CdTipoRecebimentoChequeTroco = 0
          'campos do tipo Int32

          'campos do tipo string

          If Not rdr("Ds_MensagemFatura") Is DBNull.Value Then .DsMensagemFatura = rdr("Ds_MensagemFatura") Else .DsMensagemFatura = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_MensagemPDV") Is DBNull.Value Then .DsMensagemPDV = rdr("Ds_MensagemPDV") Else .DsMensagemPDV = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_ObservacaoChequeEmitido") Is DBNull.Value Then .DsObservacaoChequeEmitido = rdr("Ds_ObservacaoChequeEmitido") Else .DsObservacaoChequeEmitido = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_PerfilSped") Is DBNull.Value Then .DsPerfilSped = rdr("Ds_PerfilSped") Else .DsPerfilSped = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_ReceitaPadraoCofinsM605") Is DBNull.Value Then .DsReceitaPadraoCofinsM605 = rdr("Ds_ReceitaPadraoCofinsM605") Else .DsReceitaPadraoCofinsM605 = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_ReceitaPadraoPisM205") Is DBNull.Value Then .DsReceitaPadraoPisM205 = rdr("Ds_ReceitaPadraoPisM205") Else .DsReceitaPadraoPisM205 = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_TextoFinalCF") Is DBNull.Value Then .DsTextoFinalCF = rdr("Ds_TextoFinalCF") Else .DsTextoFinalCF = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Ds_TituloColunaResumoRecebimentosCaixa") Is DBNull.Value Then .DsTituloColunaResumoRecebimentosCaixa = rdr("Ds_TituloColunaResumoRecebimentosCaixa") Else .DsTituloColunaResumoRecebimentosCaixa = String.Empty
          'campos do tipo string

          'campos do tipo DateTime

          If Not rdr("Dt_InicialContEstoque") Is DBNull.Value Then .DtInicialContEstoque = rdr("Dt_InicialContEstoque") Else .DtInicialContEstoque = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo DateTime

          If Not rdr("Dt_InicioControleAtivoPassivoEmContaGerencial") Is DBNull.Value Then .DtInicioControleAtivoPassivoEmContaGerencial = rdr("Dt_InicioControleAtivoPassivoEmContaGerencial") Else .DtInicioControleAtivoPassivoEmContaGerencial = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo DateTime

          If Not rdr("Dt_UltimaRotinaDiaria") Is DBNull.Value Then .DtUltimaRotinaDiaria = rdr("Dt_UltimaRotinaDiaria") Else .DtUltimaRotinaDiaria = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo DateTime

          If Not rdr("Dt_UltimoFechamento") Is DBNull.Value Then .DtUltimoFechamento = rdr("Dt_UltimoFechamento") Else .DtUltimoFechamento = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo DateTime

          If Not rdr("Dt_UltimoFechamentoFiscal") Is DBNull.Value Then .DtUltimoFechamentoFiscal = rdr("Dt_UltimoFechamentoFiscal") Else .DtUltimoFechamentoFiscal = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo DateTime

          If Not rdr("Dt_UltimoVerificacaoAbastecimentoRemanescente") Is DBNull.Value Then .DtUltimoVerificacaoAbastecimentoRemanescente = rdr("Dt_UltimoVerificacaoAbastecimentoRemanescente") Else .DtUltimoVerificacaoAbastecimentoRemanescente = DateTime.MinValue
          'campos do tipo DateTime

          'campos do tipo Byte

          If Not rdr("Fl_BloqAutCredito") Is DBNull.Value Then .FlBloqAutCredito = rdr("Fl_BloqAutCredito") Else .FlBloqAutCredito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Fl_CanCredito") Is DBNull.Value Then .FlCanCredito = rdr("Fl_CanCredito") Else .FlCanCredito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Fl_CarCob1") Is DBNull.Value Then .FlCarCob1 = rdr("Fl_CarCob1") Else .FlCarCob1 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Fl_CarCob2") Is DBNull.Value Then .FlCarCob2 = rdr("Fl_CarCob2") Else .FlCarCob2 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Fl_CarCob3") Is DBNull.Value Then .FlCarCob3 = rdr("Fl_CarCob3") Else .FlCarCob3 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Boolean

          If Not rdr("Fl_EmitirNfServicosDeCupom") Is DBNull.Value Then .FlEmitirNfServicosDeCupom = rdr("Fl_EmitirNfServicosDeCupom") Else .FlEmitirNfServicosDeCupom = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Fl_ImpNfFechamento") Is DBNull.Value Then .FlImpNfFechamento = rdr("Fl_ImpNfFechamento") Else .FlImpNfFechamento = False
          'campos do tipo Boolean

          'campos do tipo Byte

          If Not rdr("Fl_ProAdmCobranca") Is DBNull.Value Then .FlProAdmCobranca = rdr("Fl_ProAdmCobranca") Else .FlProAdmCobranca = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Fl_SempreConsultarCheque") Is DBNull.Value Then .FlSempreConsultarCheque = rdr("Fl_SempreConsultarCheque") Else .FlSempreConsultarCheque = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Boolean

          If Not rdr("Ic_AceitarChClienteCreditoADefinir") Is DBNull.Value Then .IcAceitarChClienteCreditoADefinir = rdr("Ic_AceitarChClienteCreditoADefinir") Else .IcAceitarChClienteCreditoADefinir = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AceitarChClienteNaoAutorizado") Is DBNull.Value Then .IcAceitarChClienteNaoAutorizado = rdr("Ic_AceitarChClienteNaoAutorizado") Else .IcAceitarChClienteNaoAutorizado = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AceitarChPreClienteNaoCadastrado") Is DBNull.Value Then .IcAceitarChPreClienteNaoCadastrado = rdr("Ic_AceitarChPreClienteNaoCadastrado") Else .IcAceitarChPreClienteNaoCadastrado = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AceitarClienteSemCpfOuCnpj") Is DBNull.Value Then .IcAceitarClienteSemCpfOuCnpj = rdr("Ic_AceitarClienteSemCpfOuCnpj") Else .IcAceitarClienteSemCpfOuCnpj = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") Is DBNull.Value Then .IcAceitarEstoqueNegativoNoFechamentoFiscal = rdr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") Else .IcAceitarEstoqueNegativoNoFechamentoFiscal = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") Is DBNull.Value Then .IcAutoConciliarLancamentoCaixaGeralNaInclusao = rdr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") Else .IcAutoConciliarLancamentoCaixaGeralNaInclusao = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") Is DBNull.Value Then .IcAvisarQuandoBaixarAbastAntesAberCaixa = rdr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") Else .IcAvisarQuandoBaixarAbastAntesAberCaixa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") Is DBNull.Value Then .IcPerguntarEmitirReducaoZNoFechamentoCaixa = rdr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") Else .IcPerguntarEmitirReducaoZNoFechamentoCaixa = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("No_ModoSangriaEmAcertoAbastecimento") Is DBNull.Value Then .NoModoSangriaEmAcertoAbastecimento = rdr("No_ModoSangriaEmAcertoAbastecimento") Else .NoModoSangriaEmAcertoAbastecimento = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_ModoEmissaoAutomaticaAbastecimentoPendente") Is DBNull.Value Then .NoModoEmissaoAutomaticaAbastecimentoPendente = rdr("No_ModoEmissaoAutomaticaAbastecimentoPendente") Else .NoModoEmissaoAutomaticaAbastecimentoPendente = 0
          'campos do tipo Int32

          'campos do tipo Boolean

          If Not rdr("Ic_BaixarAbastecimentosPafEcf") Is DBNull.Value Then .IcBaixarAbastecimentosPafEcf = rdr("Ic_BaixarAbastecimentosPafEcf") Else .IcBaixarAbastecimentosPafEcf = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_BloquearVendaQuandoEstoqueForNegativo") Is DBNull.Value Then .IcBloquearVendaQuandoEstoqueForNegativo = rdr("Ic_BloquearVendaQuandoEstoqueForNegativo") Else .IcBloquearVendaQuandoEstoqueForNegativo = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_BucarClienteQuandoInformarPlaca") Is DBNull.Value Then .IcBucarClienteQuandoInformarPlaca = rdr("Ic_BucarClienteQuandoInformarPlaca") Else .IcBucarClienteQuandoInformarPlaca = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") Is DBNull.Value Then .IcConcederBrindeSomente1VezParaVeiculoNoDia = rdr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") Else .IcConcederBrindeSomente1VezParaVeiculoNoDia = 0
          'campos do tipo Int32

          'campos do tipo Boolean

          If Not rdr("Ic_ConfirmarAntesEmitirSegundaViaCupom") Is DBNull.Value Then .IcConfirmarAntesEmitirSegundaViaCupom = rdr("Ic_ConfirmarAntesEmitirSegundaViaCupom") Else .IcConfirmarAntesEmitirSegundaViaCupom = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ConfirmarDiferencaGtEcfEmCupons") Is DBNull.Value Then .IcConfirmarDiferencaGtEcfEmCupons = rdr("Ic_ConfirmarDiferencaGtEcfEmCupons") Else .IcConfirmarDiferencaGtEcfEmCupons = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ControlarAtivoPassivoEmContaGerencial") Is DBNull.Value Then .IcControlarAtivoPassivoEmContaGerencial = rdr("Ic_ControlarAtivoPassivoEmContaGerencial") Else .IcControlarAtivoPassivoEmContaGerencial = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_DetalharRecebimentosFechamentoCaixa") Is DBNull.Value Then .IcDetalharRecebimentosFechamentoCaixa = rdr("Ic_DetalharRecebimentosFechamentoCaixa") Else .IcDetalharRecebimentosFechamentoCaixa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_EmitirNotaFiscalComValorLiquido") Is DBNull.Value Then .IcEmitirNotaFiscalComValorLiquido = rdr("Ic_EmitirNotaFiscalComValorLiquido") Else .IcEmitirNotaFiscalComValorLiquido = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_EmpresaPagaComissao") Is DBNull.Value Then .IcEmpresaPagaComissao = rdr("Ic_EmpresaPagaComissao") Else .IcEmpresaPagaComissao = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExigidoPAFECF") Is DBNull.Value Then .IcExigidoPAFECF = rdr("Ic_ExigidoPAFECF") Else .IcExigidoPAFECF = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("No_RegraEmissaoVendaCaixa") Is DBNull.Value Then .NoRegraEmissaoVendaCaixa = rdr("No_RegraEmissaoVendaCaixa") Else .NoRegraEmissaoVendaCaixa = 0
          'campos do tipo Int32

          'campos do tipo Boolean

          If Not rdr("Ic_ExigirDigitacaoContasAPagarNotaEntrada") Is DBNull.Value Then .IcExigirDigitacaoContasAPagarNotaEntrada = rdr("Ic_ExigirDigitacaoContasAPagarNotaEntrada") Else .IcExigirDigitacaoContasAPagarNotaEntrada = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExigirDigitacaoContrapartidaDespesa") Is DBNull.Value Then .IcExigirDigitacaoContrapartidaDespesa = rdr("Ic_ExigirDigitacaoContrapartidaDespesa") Else .IcExigirDigitacaoContrapartidaDespesa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExigirHodometroNaVenda") Is DBNull.Value Then .IcExigirHodometroNaVenda = rdr("Ic_ExigirHodometroNaVenda") Else .IcExigirHodometroNaVenda = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExigirInclusaoDeDespesaCompraConsumo") Is DBNull.Value Then .IcExigirInclusaoDeDespesaCompraConsumo = rdr("Ic_ExigirInclusaoDeDespesaCompraConsumo") Else .IcExigirInclusaoDeDespesaCompraConsumo = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExportaNotaConsumoPisCofins") Is DBNull.Value Then .IcExportaNotaConsumoPisCofins = rdr("Ic_ExportaNotaConsumoPisCofins") Else .IcExportaNotaConsumoPisCofins = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") Is DBNull.Value Then .IcExportarItemNfeModelo55DeFaturamentoParaSped = rdr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") Else .IcExportarItemNfeModelo55DeFaturamentoParaSped = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_FazerSangriaDeDinheiroPorLancamento") Is DBNull.Value Then .IcFazerSangriaDeDinheiroPorLancamento = rdr("Ic_FazerSangriaDeDinheiroPorLancamento") Else .IcFazerSangriaDeDinheiroPorLancamento = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_FecharCaixaAposReducaoZ") Is DBNull.Value Then .IcFecharCaixaAposReducaoZ = rdr("Ic_FecharCaixaAposReducaoZ") Else .IcFecharCaixaAposReducaoZ = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ForcarEanProdutoQuandoCadastrado") Is DBNull.Value Then .IcForcarEanProdutoQuandoCadastrado = rdr("Ic_ForcarEanProdutoQuandoCadastrado") Else .IcForcarEanProdutoQuandoCadastrado = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ImprimirCFComPrecoLiquido") Is DBNull.Value Then .IcImprimirCFComPrecoLiquido = rdr("Ic_ImprimirCFComPrecoLiquido") Else .IcImprimirCFComPrecoLiquido = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_IncluirSTNoRegistro54DoSintegra") Is DBNull.Value Then .IcIncluirSTNoRegistro54DoSintegra = rdr("Ic_IncluirSTNoRegistro54DoSintegra") Else .IcIncluirSTNoRegistro54DoSintegra = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") Is DBNull.Value Then .IcLancarInadiplenciaPerdidaNoFechamentoDiario = rdr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") Else .IcLancarInadiplenciaPerdidaNoFechamentoDiario = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") Is DBNull.Value Then .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = rdr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") Else .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_MostrarOpcaoLiberacaoBicoNoPDV") Is DBNull.Value Then .IcMostrarOpcaoLiberacaoBicoNoPDV = rdr("Ic_MostrarOpcaoLiberacaoBicoNoPDV") Else .IcMostrarOpcaoLiberacaoBicoNoPDV = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_MostrarVencimentoImpressaoCF") Is DBNull.Value Then .IcMostrarVencimentoImpressaoCF = rdr("Ic_MostrarVencimentoImpressaoCF") Else .IcMostrarVencimentoImpressaoCF = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") Is DBNull.Value Then .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = rdr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") Else .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitidoAjustarRecebimentoPorValor") Is DBNull.Value Then .IcPermitidoAjustarRecebimentoPorValor = rdr("Ic_PermitidoAjustarRecebimentoPorValor") Else .IcPermitidoAjustarRecebimentoPorValor = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirAjusteEstoquePorInventario") Is DBNull.Value Then .IcPermitirAjusteEstoquePorInventario = rdr("Ic_PermitirAjusteEstoquePorInventario") Else .IcPermitirAjusteEstoquePorInventario = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirDataFuturaCaixaGeral") Is DBNull.Value Then .IcPermitirDataFuturaCaixaGeral = rdr("Ic_PermitirDataFuturaCaixaGeral") Else .IcPermitirDataFuturaCaixaGeral = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirDescontoCF") Is DBNull.Value Then .IcPermitirDescontoCF = rdr("Ic_PermitirDescontoCF") Else .IcPermitirDescontoCF = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirDescontoItemCF") Is DBNull.Value Then .IcPermitirDescontoItemCF = rdr("Ic_PermitirDescontoItemCF") Else .IcPermitirDescontoItemCF = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirGerarSintegraSemFechamentoDiario") Is DBNull.Value Then .IcPermitirGerarSintegraSemFechamentoDiario = rdr("Ic_PermitirGerarSintegraSemFechamentoDiario") Else .IcPermitirGerarSintegraSemFechamentoDiario = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirLancamentoContaAPagarSemContrapartida") Is DBNull.Value Then .IcPermitirLancamentoContaAPagarSemContrapartida = rdr("Ic_PermitirLancamentoContaAPagarSemContrapartida") Else .IcPermitirLancamentoContaAPagarSemContrapartida = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirLancamentoManualCaixaGeral") Is DBNull.Value Then .IcPermitirLancamentoManualCaixaGeral = rdr("Ic_PermitirLancamentoManualCaixaGeral") Else .IcPermitirLancamentoManualCaixaGeral = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirLancamentoManualContaBanco") Is DBNull.Value Then .IcPermitirLancamentoManualContaBanco = rdr("Ic_PermitirLancamentoManualContaBanco") Else .IcPermitirLancamentoManualContaBanco = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") Is DBNull.Value Then .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = rdr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") Else .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirTransferenciaAbastecimento") Is DBNull.Value Then .IcPermitirTransferenciaAbastecimento = rdr("Ic_PermitirTransferenciaAbastecimento") Else .IcPermitirTransferenciaAbastecimento = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") Is DBNull.Value Then .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = rdr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") Else .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = rdr("Ic_Sincronizado") Else .IcSincronizado = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_UtilizaCartaoIdentificarCliente") Is DBNull.Value Then .IcUtilizaCartaoIdentificarCliente = rdr("Ic_UtilizaCartaoIdentificarCliente") Else .IcUtilizaCartaoIdentificarCliente = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_UtilizaColetaDeSangria") Is DBNull.Value Then .IcUtilizaColetaDeSangria = rdr("Ic_UtilizaColetaDeSangria") Else .IcUtilizaColetaDeSangria = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_UtilizaTransferenciaEmbalagem") Is DBNull.Value Then .IcUtilizaTransferenciaEmbalagem = rdr("Ic_UtilizaTransferenciaEmbalagem") Else .IcUtilizaTransferenciaEmbalagem = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_VerificarCheckSumNoFechamento") Is DBNull.Value Then .IcVerificarCheckSumNoFechamento = rdr("Ic_VerificarCheckSumNoFechamento") Else .IcVerificarCheckSumNoFechamento = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirConciliacaoSeDiaFechado") Is DBNull.Value Then .IcPermitirConciliacaoSeDiaFechado = rdr("Ic_PermitirConciliacaoSeDiaFechado") Else .IcPermitirConciliacaoSeDiaFechado = False
          'campos do tipo Boolean

          'campos do tipo string

          If Not rdr("Nm_MensagemBoleta") Is DBNull.Value Then .NmMensagemBoleta = rdr("Nm_MensagemBoleta") Else .NmMensagemBoleta = String.Empty
          'campos do tipo string

          'campos do tipo Int32

          If Not rdr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = rdr("No_ChecksumPAF") Else .NoChecksumPAF = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_MetodoApropriacaoCreditoPisCofins") Is DBNull.Value Then .NoMetodoApropriacaoCreditoPisCofins = rdr("No_MetodoApropriacaoCreditoPisCofins") Else .NoMetodoApropriacaoCreditoPisCofins = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_ModoControleVendaCartao") Is DBNull.Value Then .NoModoControleVendaCartao = rdr("No_ModoControleVendaCartao") Else .NoModoControleVendaCartao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") Is DBNull.Value Then .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = rdr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") Else .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_RegimeEscrituracao") Is DBNull.Value Then .NoRegimeEscrituracao = rdr("No_RegimeEscrituracao") Else .NoRegimeEscrituracao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoDescontoPadraoCF") Is DBNull.Value Then .NoTipoDescontoPadraoCF = rdr("No_TipoDescontoPadraoCF") Else .NoTipoDescontoPadraoCF = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoImpressaoBoleta") Is DBNull.Value Then .NoTipoImpressaoBoleta = rdr("No_TipoImpressaoBoleta") Else .NoTipoImpressaoBoleta = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoRegistroICMS") Is DBNull.Value Then .NoTipoRegistroICMS = rdr("No_TipoRegistroICMS") Else .NoTipoRegistroICMS = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoRelatorioAnaliticoDoCaixa") Is DBNull.Value Then .NoTipoRelatorioAnaliticoDoCaixa = rdr("No_TipoRelatorioAnaliticoDoCaixa") Else .NoTipoRelatorioAnaliticoDoCaixa = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoSpedPisCofins") Is DBNull.Value Then .NoTipoSpedPisCofins = rdr("No_TipoSpedPisCofins") Else .NoTipoSpedPisCofins = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoTelaInicialDeVendas") Is DBNull.Value Then .NoTipoTelaInicialDeVendas = rdr("No_TipoTelaInicialDeVendas") Else .NoTipoTelaInicialDeVendas = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_TipoTributacaoFederal") Is DBNull.Value Then .NoTipoTributacaoFederal = rdr("No_TipoTributacaoFederal") Else .NoTipoTributacaoFederal = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_UltimoNsuDeNfe") Is DBNull.Value Then .NoUltimoNsuDeNfe = rdr("No_UltimoNsuDeNfe") Else .NoUltimoNsuDeNfe = 0
          'campos do tipo Int32

          'campos do tipo Byte

          If Not rdr("Qt_BloqAutCredito") Is DBNull.Value Then .QtBloqAutCredito = rdr("Qt_BloqAutCredito") Else .QtBloqAutCredito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Qt_CanCredito") Is DBNull.Value Then .QtCanCredito = rdr("Qt_CanCredito") Else .QtCanCredito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Int32

          If Not rdr("Qt_CaracterPesoBalanca") Is DBNull.Value Then .QtCaracterPesoBalanca = rdr("Qt_CaracterPesoBalanca") Else .QtCaracterPesoBalanca = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_CaractersCodigoProdutoBalanca") Is DBNull.Value Then .QtCaractersCodigoProdutoBalanca = rdr("Qt_CaractersCodigoProdutoBalanca") Else .QtCaractersCodigoProdutoBalanca = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_CaracterValorTotalBalanca") Is DBNull.Value Then .QtCaracterValorTotalBalanca = rdr("Qt_CaracterValorTotalBalanca") Else .QtCaracterValorTotalBalanca = 0
          'campos do tipo Int32

          'campos do tipo Byte

          If Not rdr("Qt_CarCob1") Is DBNull.Value Then .QtCarCob1 = rdr("Qt_CarCob1") Else .QtCarCob1 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Qt_CarCob2") Is DBNull.Value Then .QtCarCob2 = rdr("Qt_CarCob2") Else .QtCarCob2 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Qt_CarCob3") Is DBNull.Value Then .QtCarCob3 = rdr("Qt_CarCob3") Else .QtCarCob3 = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Byte

          If Not rdr("Qt_DiasAtrasoPermitirLibCredito") Is DBNull.Value Then .QtDiasAtrasoPermitirLibCredito = rdr("Qt_DiasAtrasoPermitirLibCredito") Else .QtDiasAtrasoPermitirLibCredito = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Int32

          If Not rdr("Qt_DiasCompensacaoChequeLimiteCredito") Is DBNull.Value Then .QtDiasCompensacaoChequeLimiteCredito = rdr("Qt_DiasCompensacaoChequeLimiteCredito") Else .QtDiasCompensacaoChequeLimiteCredito = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_DiasConCobIns") Is DBNull.Value Then .QtDiasConCobIns = rdr("Qt_DiasConCobIns") Else .QtDiasConCobIns = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_DiasPermitidoAbrirCaixaAntigo") Is DBNull.Value Then .QtDiasPermitidoAbrirCaixaAntigo = rdr("Qt_DiasPermitidoAbrirCaixaAntigo") Else .QtDiasPermitidoAbrirCaixaAntigo = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_DiasPermitirMovimentoAposUltimoFechamento") Is DBNull.Value Then .QtDiasPermitirMovimentoAposUltimoFechamento = rdr("Qt_DiasPermitirMovimentoAposUltimoFechamento") Else .QtDiasPermitirMovimentoAposUltimoFechamento = 0
          'campos do tipo Int32

          'campos do tipo Byte

          If Not rdr("Qt_DiasSemCobrarJuros") Is DBNull.Value Then .QtDiasSemCobrarJuros = rdr("Qt_DiasSemCobrarJuros") Else .QtDiasSemCobrarJuros = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Int32

          If Not rdr("Qt_MaximaMostrarAbastecimentosPendentes") Is DBNull.Value Then .QtMaximaMostrarAbastecimentosPendentes = rdr("Qt_MaximaMostrarAbastecimentosPendentes") Else .QtMaximaMostrarAbastecimentosPendentes = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_MaximaTransfEmbalagem") Is DBNull.Value Then .QtMaximaTransfEmbalagem = rdr("Qt_MaximaTransfEmbalagem") Else .QtMaximaTransfEmbalagem = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("Qt_MaximoAbastecimentoPorCupom") Is DBNull.Value Then .QtMaximoAbastecimentoPorCupom = rdr("Qt_MaximoAbastecimentoPorCupom") Else .QtMaximoAbastecimentoPorCupom = 0
          'campos do tipo Int32

          'campos do tipo Byte

          If Not rdr("Qt_ProAdmCobranca") Is DBNull.Value Then .QtProAdmCobranca = rdr("Qt_ProAdmCobranca") Else .QtProAdmCobranca = Byte.MinValue
          'campos do tipo Byte

          'campos do tipo Int32

          If Not rdr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") Is DBNull.Value Then .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = rdr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") Else .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = 0
          'campos do tipo Int32

          'campos do tipo Decimal

          If Not rdr("Tx_Cofins") Is DBNull.Value Then .TxCofins = rdr("Tx_Cofins") Else .TxCofins = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_ComissaoPadrao") Is DBNull.Value Then .TxComissaoPadrao = rdr("Tx_ComissaoPadrao") Else .TxComissaoPadrao = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_Iss") Is DBNull.Value Then .TxIss = rdr("Tx_Iss") Else .TxIss = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_MargemTransferenciaEmbalagemMaxima") Is DBNull.Value Then .TxMargemTransferenciaEmbalagemMaxima = rdr("Tx_MargemTransferenciaEmbalagemMaxima") Else .TxMargemTransferenciaEmbalagemMaxima = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_MargemTransferenciaEmbalagemMinima") Is DBNull.Value Then .TxMargemTransferenciaEmbalagemMinima = rdr("Tx_MargemTransferenciaEmbalagemMinima") Else .TxMargemTransferenciaEmbalagemMinima = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_MaxPerdaSobra") Is DBNull.Value Then .TxMaxPerdaSobra = rdr("Tx_MaxPerdaSobra") Else .TxMaxPerdaSobra = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_Mora") Is DBNull.Value Then .TxMora = rdr("Tx_Mora") Else .TxMora = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Tx_Pis") Is DBNull.Value Then .TxPis = rdr("Tx_Pis") Else .TxPis = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Vl_ChequeMaior") Is DBNull.Value Then .VlChequeMaior = rdr("Vl_ChequeMaior") Else .VlChequeMaior = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") Is DBNull.Value Then .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = rdr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") Else .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Vl_DespesaBoleta") Is DBNull.Value Then .VlDespesaBoleta = rdr("Vl_DespesaBoleta") Else .VlDespesaBoleta = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Decimal

          If Not rdr("Vl_PadraoLimiteCreditoCliente") Is DBNull.Value Then .VlPadraoLimiteCreditoCliente = rdr("Vl_PadraoLimiteCreditoCliente") Else .VlPadraoLimiteCreditoCliente = Decimal.Zero
          'campos do tipo Decimal

          'campos do tipo Boolean

          If Not rdr("Ic_UtilizaFluxoDeCaixa") Is DBNull.Value Then .IcUtilizaFluxoDeCaixa = rdr("Ic_UtilizaFluxoDeCaixa") Else .IcUtilizaFluxoDeCaixa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") Is DBNull.Value Then .IcValidarFechamentoCartaoComCaixasNoFechamento = rdr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") Else .IcValidarFechamentoCartaoComCaixasNoFechamento = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("No_ModoMostrarPendenciaNoAcertoAbastecimento") Is DBNull.Value Then .NoModoMostrarPendenciaNoAcertoAbastecimento = rdr("No_ModoMostrarPendenciaNoAcertoAbastecimento") Else .NoModoMostrarPendenciaNoAcertoAbastecimento = 0
          'campos do tipo Int32

          'campos do tipo string

          If Not rdr("Ds_RNTRC") Is DBNull.Value Then .DsRNTRC = rdr("Ds_RNTRC") Else .DsRNTRC = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = rdr("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = rdr("Nm_Fantasia") Else .NmFantasia = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = rdr("Nm_Pessoa") Else .NmPessoa = String.Empty
          'campos do tipo string

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirAlterarNotaFaturamento") Is DBNull.Value Then .IcPermitirAlterarNotaFaturamento = rdr("Ic_PermitirAlterarNotaFaturamento") Else .IcPermitirAlterarNotaFaturamento = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then .IcPermitirSomenteCaixaSequencial1 = rdr("Ic_PermitirSomenteCaixaSequencial1") Else .IcPermitirSomenteCaixaSequencial1 = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExportarNotaDeEntradaSemCredito") Is DBNull.Value Then .IcExportarNotaDeEntradaSemCredito = rdr("Ic_ExportarNotaDeEntradaSemCredito") Else .IcExportarNotaDeEntradaSemCredito = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirCupomAcertadoParaClienteBloqueado") Is DBNull.Value Then .IcPermitirCupomAcertadoParaClienteBloqueado = rdr("Ic_PermitirCupomAcertadoParaClienteBloqueado") Else .IcPermitirCupomAcertadoParaClienteBloqueado = False
          'campos do tipo Boolean

          'campos do tipo string

          If Not rdr("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = rdr("Cd_IEstRg") Else .CdIEstRg = String.Empty
          'campos do tipo string

          'campos do tipo string

          If Not rdr("Nm_EMail") Is DBNull.Value Then .NmEMail = rdr("Nm_EMail") Else .NmEMail = String.Empty
          'campos do tipo string

          'campos do tipo Int32

          If Not rdr("Cd_TipoApuracaoPisCofins") Is DBNull.Value Then .CdTipoApuracaoPisCofins = rdr("Cd_TipoApuracaoPisCofins") Else .CdTipoApuracaoPisCofins = 0
          'campos do tipo Int32

          'campos do tipo string

          If Not rdr("Ds_SerieCertificadoNfe") Is DBNull.Value Then .DsSerieCertificadoNfe = rdr("Ds_SerieCertificadoNfe") Else .DsSerieCertificadoNfe = String.Empty
          'campos do tipo string

          'campos do tipo Boolean

          If Not rdr("Fl_ControlarLimiteCreditoVendaCheque") Is DBNull.Value Then .FlControlarLimiteCreditoVendaCheque = rdr("Fl_ControlarLimiteCreditoVendaCheque") Else .FlControlarLimiteCreditoVendaCheque = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") Is DBNull.Value Then .QtAbastecimentoPorCupomEmEmissaoAutomatica = rdr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") Else .QtAbastecimentoPorCupomEmEmissaoAutomatica = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_ModoAjusteKardexComLmc") Is DBNull.Value Then .NoModoAjusteKardexComLmc = rdr("No_ModoAjusteKardexComLmc") Else .NoModoAjusteKardexComLmc = 0
          'campos do tipo Int32

          'campos do tipo Boolean

          If Not rdr("Ic_PermitirIncluirChequeTrocoNoTroco") Is DBNull.Value Then .IcPermitirIncluirChequeTrocoNoTroco = rdr("Ic_PermitirIncluirChequeTrocoNoTroco") Else .IcPermitirIncluirChequeTrocoNoTroco = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") Is DBNull.Value Then .IcExigirDataAbastecimentoIgualDataDoCaixa = rdr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") Else .IcExigirDataAbastecimentoIgualDataDoCaixa = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") Is DBNull.Value Then .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = rdr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") Else .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = False
          'campos do tipo Boolean

          'campos do tipo Boolean

          If Not rdr("Ic_VendeCombustiveis") Is DBNull.Value Then .IcVendeCombustiveis = rdr("Ic_VendeCombustiveis") Else .IcVendeCombustiveis = False
          'campos do tipo Boolean

          'campos do tipo Int32

          If Not rdr("No_ModoCalcularAcumuloVeiculo") Is DBNull.Value Then .NoModoCalcularAcumuloVeiculo = rdr("No_ModoCalcularAcumuloVeiculo") Else .NoModoCalcularAcumuloVeiculo = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_Atualizacao") Is DBNull.Value Then .NoAtualizacao = rdr("No_Atualizacao") Else .NoAtualizacao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_BDFezAtualizacao") Is DBNull.Value Then .NoBDFezAtualizacao = rdr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = 0
          'campos do tipo Int32

          'campos do tipo Int32

          If Not rdr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = rdr("No_CheckSum") Else .NoCheckSum = 0
          'campos do tipo Int32


        End With

        'Adicionaod objeto à coleção de retorno.
        colBO.Add(bo)


      End While

    Catch ex As Exception
      ' The caught exception is thrown again as the same object, so a refused permission
      ' (ErroGenericoException) and any database or conversion error both reach the caller with
      ' their original type and message. Nothing is returned on this path, and the rows already
      ' converted into colBO are discarded. The Finally block below still runs before the
      ' exception leaves the method, so the reader is closed here as well.
      Throw ex

    Finally
      ' Verifica se o código anterior usou um objeto DataReader antes de sair do método.

      If Not rdr Is Nothing Then

        ' Se sim, fecha o mesmo para liberar o objeto Connection associado.
        rdr.Close()

      End If

    End Try

    ' Retorna a coleção de objetos.
    Return colBO
  End Function

#End Region

End Class
