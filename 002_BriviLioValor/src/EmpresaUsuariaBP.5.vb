' Reads one EmpresaUsuaria configuration row through the data layer and copies it into a new
' EmpresaUsuariaBO. _obter first rejects a zero key, then checks the "Consultar" permission, then
' asks a DAL made by FabricaDeDados for a DbDataReader, and finally converts every column of the
' first row into a typed property, replacing database nulls with a default for each type. The
' BDados member is used both for the query and for the new object, so the result is tied to the
' same database access object. The reader is closed in Finally on every path, and the method
' returns Nothing when no row comes back, so callers must check for Nothing before using the
' result.
Imports System.Net.Mail
Imports System.Data.Common

Partial Public Class EmpresaUsuariaBP

#Region "Busca dados da empresa"

    ''' <summary>
    ''' Returns a fully populated EmpresaUsuariaBO for a nonzero key, or Nothing when the query
    ''' finds no row. Friend limits callers to the same assembly. The parameter is declared ByRef,
    ''' but nothing here assigns to it, so the caller's variable keeps its value after the call.
    ''' Exceptions from validation, permission, query or conversion all reach the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As EmpresaUsuariaBO
        ' Only zero is rejected. Negative keys pass through to the query and simply return Nothing
        ' if no row matches. This check runs before any DAL is built or any permission is checked,
        ' so a zero key fails without touching the database.
        If CdPessoaUsuaria = 0 Then
            ' A plain Exception is used here, not ErroGenericoException, so callers that catch
            ' only the permission error type will not intercept a missing key.
            Throw New Exception("Erro na consulta da EmpresaUsuaria, não foi informado o código para pesquisa")
        End If

        ' A fresh DAL instance comes from the factory on every call. The local has the same name
        ' as its interface type, and inside this method that name refers to the local, so the
        ' _obter call at the query step is an instance call on this object.
        Dim IEmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        ' Starts as Nothing so that Finally can tell whether a reader was ever obtained. If the
        ' permission check or the DAL call throws, nothing is closed.
        Dim rsTemp As DbDataReader = Nothing
        ' This stays Nothing unless a row is read and fully converted, and Nothing is what the
        ' method returns as "not found".
        Dim novoItem As EmpresaUsuariaBO = Nothing 

        ' The permission check sits inside the Try as well, so its exception takes the same
        ' Catch/Finally path as query and conversion errors.
        Try
            ' The permission is checked before the query, so a user without "Consultar" rights
            ' causes no database read. The result of _acessoPermitido for that action alone
            ' decides whether execution continues. A False result raises ErroGenericoException
            ' with the message shown.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The key and the class's BDados are passed to the DAL. A DbDataReader starts
            ' positioned before its first row, so Read must succeed before any Item lookup below
            ' is valid.
            rsTemp = IEmpresaUsuariaDAL._obter(BDados, CdPessoaUsuaria)

            ' Read is called once, so only the first row returned is used and any further rows are
            ' ignored. When Read returns False, the whole block is skipped, novoItem stays
            ' Nothing, and the method returns Nothing without raising an error.
            If rsTemp.Read Then
                ' The new object gets the same BDados used for the query, so any later database
                ' work it does goes through that same access object.
                Dim novaEmpresa As New EmpresaUsuariaBO(BDados)
                ' Every line below follows one pattern: Item looks the column up by name, tests
                ' for DBNull.Value, and only then converts with CType. Converting DBNull.Value
                ' directly to String or to a numeric type would throw InvalidCastException. A
                ' column name that the DAL's result set does not contain makes the lookup fail,
                ' and that exception leaves through Catch.
                With novaEmpresa
                    ' Null text columns become String.Empty, so string properties filled here
                    ' never hold Nothing. A null column and a stored empty string look the same
                    ' afterwards.
                    If rsTemp.Item("Cd_AtividadeEconomica") IsNot DBNull.Value Then .CdAtividadeEconomica = CType(rsTemp.Item("Cd_AtividadeEconomica"), String) Else .CdAtividadeEconomica = String.Empty
                    ' Integer codes default to 0 when null, so 0 means both "not set" and a stored
                    ' zero. CType widens smaller stored integers. A stored value outside the
                    ' Integer range, such as 3,000,000,000, would raise OverflowException and
                    ' abort the whole load.
                    If rsTemp.Item("Cd_BancoEmissaoBoleta") IsNot DBNull.Value Then .CdBancoEmissaoBoleta = CType(rsTemp.Item("Cd_BancoEmissaoBoleta"), Integer) Else .CdBancoEmissaoBoleta = 0
                    If rsTemp.Item("Cd_ContaContAcreFatura") IsNot DBNull.Value Then .CdContaContAcreFatura = CType(rsTemp.Item("Cd_ContaContAcreFatura"), Integer) Else .CdContaContAcreFatura = 0
                    If rsTemp.Item("Cd_ContaContDesFatura") IsNot DBNull.Value Then .CdContaContDesFatura = CType(rsTemp.Item("Cd_ContaContDesFatura"), Integer) Else .CdContaContDesFatura = 0
                    If rsTemp.Item("Cd_ContaContJurosRecebidos") IsNot DBNull.Value Then .CdContaContJurosRecebidos = CType(rsTemp.Item("Cd_ContaContJurosRecebidos"), Integer) Else .CdContaContJurosRecebidos = 0
                    ' This code is read as String, while the similarly named
                    ' Cd_ContaGerencialInadiplencia on the next line is read as Integer. The CType
                    ' target on each line must match its property's type, column by column.
                    If rsTemp.Item("Cd_ContaGerencialEstoque") IsNot DBNull.Value Then .CdContaGerencialEstoque = CType(rsTemp.Item("Cd_ContaGerencialEstoque"), String) Else .CdContaGerencialEstoque = String.Empty
                    If rsTemp.Item("Cd_ContaGerencialInadiplencia") IsNot DBNull.Value Then .CdContaGerencialInadiplencia = CType(rsTemp.Item("Cd_ContaGerencialInadiplencia"), Integer) Else .CdContaGerencialInadiplencia = 0
                    If rsTemp.Item("Cd_ContaGerencialTaxaVendaComCartao") IsNot DBNull.Value Then .CdContaGerencialTaxaVendaComCartao = CType(rsTemp.Item("Cd_ContaGerencialTaxaVendaComCartao"), Integer) Else .CdContaGerencialTaxaVendaComCartao = 0
                    If rsTemp.Item("Cd_ContaPerdaEvaporacao") IsNot DBNull.Value Then .CdContaPerdaEvaporacao = CType(rsTemp.Item("Cd_ContaPerdaEvaporacao"), Integer) Else .CdContaPerdaEvaporacao = 0
                    ' Cd_Crc is kept as text, so any leading zeros or punctuation stored in the
                    ' column are preserved exactly.
                    If rsTemp.Item("Cd_Crc") IsNot DBNull.Value Then .CdCrc = CType(rsTemp.Item("Cd_Crc"), String) Else .CdCrc = String.Empty
                    If rsTemp.Item("Cd_FornecedorContador") IsNot DBNull.Value Then .CdFornecedorContador = CType(rsTemp.Item("Cd_FornecedorContador"), Integer) Else .CdFornecedorContador = 0
                    If rsTemp.Item("Cd_FornecedorEscritorioContabilidade") IsNot DBNull.Value Then .CdFornecedorEscritorioContabilidade = CType(rsTemp.Item("Cd_FornecedorEscritorioContabilidade"), Integer) Else .CdFornecedorEscritorioContabilidade = 0
                    If rsTemp.Item("Cd_GrupoClientePadrao") IsNot DBNull.Value Then .CdGrupoClientePadrao = CType(rsTemp.Item("Cd_GrupoClientePadrao"), Integer) Else .CdGrupoClientePadrao = 0
                    ' The object's key comes from the returned row, not from the parameter, so the
                    ' result carries whatever value the database returned for this column.
                    If rsTemp.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(rsTemp.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    ' Numeric option columns with the No_ prefix are copied as raw Integer values;
                    ' nothing here checks them against a list of allowed values.
                    If rsTemp.Item("No_OpcaoTributacaoReceitaFederal") IsNot DBNull.Value Then .NoOpcaoTributacaoReceitaFederal = CType(rsTemp.Item("No_OpcaoTributacaoReceitaFederal"), Integer) Else .NoOpcaoTributacaoReceitaFederal = 0
                    If rsTemp.Item("Cd_TipoContaAReceberFaturamentoCartaFrete") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoCartaFrete = CType(rsTemp.Item("Cd_TipoContaAReceberFaturamentoCartaFrete"), Integer) Else .CdTipoContaAReceberFaturamentoCartaFrete = 0
                    If rsTemp.Item("Cd_TipoContaAReceberFaturamentoVale") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoVale = CType(rsTemp.Item("Cd_TipoContaAReceberFaturamentoVale"), Integer) Else .CdTipoContaAReceberFaturamentoVale = 0
                    If rsTemp.Item("Cd_TipoContaAReceberFaturamentoVendaCartao") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoVendaCartao = CType(rsTemp.Item("Cd_TipoContaAReceberFaturamentoVendaCartao"), Integer) Else .CdTipoContaAReceberFaturamentoVendaCartao = 0
                    ' Byte targets accept only 0 through 255. A stored 300 or -1 raises
                    ' OverflowException during conversion, and the load fails instead of
                    ' truncating the value.
                    If rsTemp.Item("Cd_TipoLanCCBancariaDeposito") IsNot DBNull.Value Then .CdTipoLanCCBancariaDeposito = CType(rsTemp.Item("Cd_TipoLanCCBancariaDeposito"), Byte) Else .CdTipoLanCCBancariaDeposito = 0
                    ' Same Byte range rule as the column above: a null becomes 0, and a value over
                    ' 255 throws.
                    If rsTemp.Item("Cd_TipoNfFaturamento") IsNot DBNull.Value Then .CdTipoNfFaturamento = CType(rsTemp.Item("Cd_TipoNfFaturamento"), Byte) Else .CdTipoNfFaturamento = 0
                    If rsTemp.Item("Cd_TipoRecebimentoChequeTroco") IsNot DBNull.Value Then .CdTipoRecebimentoChequeTroco = CType(rsTemp.Item("Cd_TipoRecebimentoChequeTroco"), Integer) Else .CdTipoRecebimentoChequeTroco = 0
                    If rsTemp.Item("Ds_MensagemFatura") IsNot DBNull.Value Then .DsMensagemFatura = CType(rsTemp.Item("Ds_MensagemFatura"), String) Else .DsMensagemFatura = String.Empty
                    If rsTemp.Item("Ds_MensagemPDV") IsNot DBNull.Value Then .DsMensagemPDV = CType(rsTemp.Item("Ds_MensagemPDV"), String) Else .DsMensagemPDV = String.Empty
                    If rsTemp.Item("Ds_ObservacaoChequeEmitido") IsNot DBNull.Value Then .DsObservacaoChequeEmitido = CType(rsTemp.Item("Ds_ObservacaoChequeEmitido"), String) Else .DsObservacaoChequeEmitido = String.Empty
                    If rsTemp.Item("Ds_PerfilSped") IsNot DBNull.Value Then .DsPerfilSped = CType(rsTemp.Item("Ds_PerfilSped"), String) Else .DsPerfilSped = String.Empty
                    If rsTemp.Item("Ds_ReceitaPadraoCofinsM605") IsNot DBNull.Value Then .DsReceitaPadraoCofinsM605 = CType(rsTemp.Item("Ds_ReceitaPadraoCofinsM605"), String) Else .DsReceitaPadraoCofinsM605 = String.Empty
                    If rsTemp.Item("Ds_ReceitaPadraoPisM205") IsNot DBNull.Value Then .DsReceitaPadraoPisM205 = CType(rsTemp.Item("Ds_ReceitaPadraoPisM205"), String) Else .DsReceitaPadraoPisM205 = String.Empty
                    If rsTemp.Item("Ds_TextoFinalCF") IsNot DBNull.Value Then .DsTextoFinalCF = CType(rsTemp.Item("Ds_TextoFinalCF"), String) Else .DsTextoFinalCF = String.Empty
                    If rsTemp.Item("Ds_TituloColunaResumoRecebimentosCaixa") IsNot DBNull.Value Then .DsTituloColunaResumoRecebimentosCaixa = CType(rsTemp.Item("Ds_TituloColunaResumoRecebimentosCaixa"), String) Else .DsTituloColunaResumoRecebimentosCaixa = String.Empty
                    ' A null date is set to Nothing. In VB, assigning Nothing gives a value type
                    ' its default. So if this property is a plain Date it becomes 1/1/0001
                    ' 00:00:00 (Date.MinValue), while a Nullable(Of Date) property would hold no
                    ' value. Code that reads these dates must test for whichever of these the
                    ' property type produces.
                    If rsTemp.Item("Dt_InicialContEstoque") IsNot DBNull.Value Then .DtInicialContEstoque = CType(rsTemp.Item("Dt_InicialContEstoque"), Date) Else .DtInicialContEstoque = Nothing
                    If rsTemp.Item("Dt_InicioControleAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then .DtInicioControleAtivoPassivoEmContaGerencial = CType(rsTemp.Item("Dt_InicioControleAtivoPassivoEmContaGerencial"), Date) Else .DtInicioControleAtivoPassivoEmContaGerencial = Nothing
                    If rsTemp.Item("Dt_UltimaRotinaDiaria") IsNot DBNull.Value Then .DtUltimaRotinaDiaria = CType(rsTemp.Item("Dt_UltimaRotinaDiaria"), Date) Else .DtUltimaRotinaDiaria = Nothing
                    ' Handled like the other Dt_ columns. A null here becomes the same default as
                    ' in those, so "never set" cannot be told apart from that default value.
                    If rsTemp.Item("Dt_UltimoFechamento") IsNot DBNull.Value Then .DtUltimoFechamento = CType(rsTemp.Item("Dt_UltimoFechamento"), Date) Else .DtUltimoFechamento = Nothing
                    If rsTemp.Item("Dt_UltimoFechamentoFiscal") IsNot DBNull.Value Then .DtUltimoFechamentoFiscal = CType(rsTemp.Item("Dt_UltimoFechamentoFiscal"), Date) Else .DtUltimoFechamentoFiscal = Nothing
                    If rsTemp.Item("Dt_UltimoVerificacaoAbastecimentoRemanescente") IsNot DBNull.Value Then .DtUltimoVerificacaoAbastecimentoRemanescente = CType(rsTemp.Item("Dt_UltimoVerificacaoAbastecimentoRemanescente"), Date) Else .DtUltimoVerificacaoAbastecimentoRemanescente = Nothing
                    ' Fl_ columns read as Byte keep whatever number is stored; nothing here limits
                    ' them to 0 or 1. For example, a stored 2 stays 2: a test for nonzero treats
                    ' it as on, while a test for equality with 1 does not.
                    If rsTemp.Item("Fl_BloqAutCredito") IsNot DBNull.Value Then .FlBloqAutCredito = CType(rsTemp.Item("Fl_BloqAutCredito"), Byte) Else .FlBloqAutCredito = 0
                    If rsTemp.Item("Fl_CanCredito") IsNot DBNull.Value Then .FlCanCredito = CType(rsTemp.Item("Fl_CanCredito"), Byte) Else .FlCanCredito = 0
                    If rsTemp.Item("Fl_CarCob1") IsNot DBNull.Value Then .FlCarCob1 = CType(rsTemp.Item("Fl_CarCob1"), Byte) Else .FlCarCob1 = 0
                    If rsTemp.Item("Fl_CarCob2") IsNot DBNull.Value Then .FlCarCob2 = CType(rsTemp.Item("Fl_CarCob2"), Byte) Else .FlCarCob2 = 0
                    If rsTemp.Item("Fl_CarCob3") IsNot DBNull.Value Then .FlCarCob3 = CType(rsTemp.Item("Fl_CarCob3"), Byte) Else .FlCarCob3 = 0
                    ' Unlike the Byte Fl_ columns just above, this one is converted to Boolean.
                    ' VB's Object-to-Boolean conversion accepts a bit value and also numbers,
                    ' turning any nonzero value such as 2 into True and 0 into False.
                    If rsTemp.Item("Fl_EmitirNfServicosDeCupom") IsNot DBNull.Value Then .FlEmitirNfServicosDeCupom = CType(rsTemp.Item("Fl_EmitirNfServicosDeCupom"), Boolean) Else .FlEmitirNfServicosDeCupom = False
                    If rsTemp.Item("Fl_ImpNfFechamento") IsNot DBNull.Value Then .FlImpNfFechamento = CType(rsTemp.Item("Fl_ImpNfFechamento"), Boolean) Else .FlImpNfFechamento = False
                    If rsTemp.Item("Fl_ProAdmCobranca") IsNot DBNull.Value Then .FlProAdmCobranca = CType(rsTemp.Item("Fl_ProAdmCobranca"), Byte) Else .FlProAdmCobranca = 0
                    If rsTemp.Item("Fl_SempreConsultarCheque") IsNot DBNull.Value Then .FlSempreConsultarCheque = CType(rsTemp.Item("Fl_SempreConsultarCheque"), Byte) Else .FlSempreConsultarCheque = 0
                    ' Ic_ flags read as Boolean default to False when null, so an unset flag
                    ' behaves exactly like one explicitly stored as false.
                    If rsTemp.Item("Ic_AceitarChClienteCreditoADefinir") IsNot DBNull.Value Then .IcAceitarChClienteCreditoADefinir = CType(rsTemp.Item("Ic_AceitarChClienteCreditoADefinir"), Boolean) Else .IcAceitarChClienteCreditoADefinir = False
                    If rsTemp.Item("Ic_AceitarChClienteNaoAutorizado") IsNot DBNull.Value Then .IcAceitarChClienteNaoAutorizado = CType(rsTemp.Item("Ic_AceitarChClienteNaoAutorizado"), Boolean) Else .IcAceitarChClienteNaoAutorizado = False
                    If rsTemp.Item("Ic_AceitarChPreClienteNaoCadastrado") IsNot DBNull.Value Then .IcAceitarChPreClienteNaoCadastrado = CType(rsTemp.Item("Ic_AceitarChPreClienteNaoCadastrado"), Boolean) Else .IcAceitarChPreClienteNaoCadastrado = False
                    If rsTemp.Item("Ic_AceitarClienteSemCpfOuCnpj") IsNot DBNull.Value Then .IcAceitarClienteSemCpfOuCnpj = CType(rsTemp.Item("Ic_AceitarClienteSemCpfOuCnpj"), Boolean) Else .IcAceitarClienteSemCpfOuCnpj = False
                    If rsTemp.Item("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") IsNot DBNull.Value Then .IcAceitarEstoqueNegativoNoFechamentoFiscal = CType(rsTemp.Item("Ic_AceitarEstoqueNegativoNoFechamentoFiscal"), Boolean) Else .IcAceitarEstoqueNegativoNoFechamentoFiscal = False
                    If rsTemp.Item("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") IsNot DBNull.Value Then .IcAutoConciliarLancamentoCaixaGeralNaInclusao = CType(rsTemp.Item("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao"), Boolean) Else .IcAutoConciliarLancamentoCaixaGeralNaInclusao = False
                    If rsTemp.Item("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") IsNot DBNull.Value Then .IcAvisarQuandoBaixarAbastAntesAberCaixa = CType(rsTemp.Item("Ic_AvisarQuandoBaixarAbastAntesAberCaixa"), Boolean) Else .IcAvisarQuandoBaixarAbastAntesAberCaixa = False
                    ' These mode numbers are stored as plain Integer values. A null gives 0, which
                    ' callers cannot tell apart from a stored mode 0.
                    If rsTemp.Item("No_ModoSangriaEmAcertoAbastecimento") IsNot DBNull.Value Then .NoModoSangriaEmAcertoAbastecimento = CType(rsTemp.Item("No_ModoSangriaEmAcertoAbastecimento"), Integer) Else .NoModoSangriaEmAcertoAbastecimento = 0
                    If rsTemp.Item("No_ModoEmissaoAutomaticaAbastecimentoPendente") IsNot DBNull.Value Then .NoModoEmissaoAutomaticaAbastecimentoPendente = CType(rsTemp.Item("No_ModoEmissaoAutomaticaAbastecimentoPendente"), Integer) Else .NoModoEmissaoAutomaticaAbastecimentoPendente = 0
                    If rsTemp.Item("Ic_BaixarAbastecimentosPafEcf") IsNot DBNull.Value Then .IcBaixarAbastecimentosPafEcf = CType(rsTemp.Item("Ic_BaixarAbastecimentosPafEcf"), Boolean) Else .IcBaixarAbastecimentosPafEcf = False
                    If rsTemp.Item("Ic_BloquearVendaQuandoEstoqueForNegativo") IsNot DBNull.Value Then .IcBloquearVendaQuandoEstoqueForNegativo = CType(rsTemp.Item("Ic_BloquearVendaQuandoEstoqueForNegativo"), Boolean) Else .IcBloquearVendaQuandoEstoqueForNegativo = False
                    If rsTemp.Item("Ic_BucarClienteQuandoInformarPlaca") IsNot DBNull.Value Then .IcBucarClienteQuandoInformarPlaca = CType(rsTemp.Item("Ic_BucarClienteQuandoInformarPlaca"), Boolean) Else .IcBucarClienteQuandoInformarPlaca = False
                    ' This Ic_ column is converted to Integer and defaults to 0, unlike the
                    ' Boolean Ic_ columns around it. If the column holds a bit or Boolean, VB's
                    ' Object-to-Integer conversion yields -1 for true and 0 for false. A test for
                    ' equality with 1 would then never match, while a test for nonzero covers both
                    ' cases.
                    If rsTemp.Item("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") IsNot DBNull.Value Then .IcConcederBrindeSomente1VezParaVeiculoNoDia = CType(rsTemp.Item("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia"), Integer) Else .IcConcederBrindeSomente1VezParaVeiculoNoDia = 0
                    If rsTemp.Item("Ic_ConfirmarAntesEmitirSegundaViaCupom") IsNot DBNull.Value Then .IcConfirmarAntesEmitirSegundaViaCupom = CType(rsTemp.Item("Ic_ConfirmarAntesEmitirSegundaViaCupom"), Boolean) Else .IcConfirmarAntesEmitirSegundaViaCupom = False
                    If rsTemp.Item("Ic_ConfirmarDiferencaGtEcfEmCupons") IsNot DBNull.Value Then .IcConfirmarDiferencaGtEcfEmCupons = CType(rsTemp.Item("Ic_ConfirmarDiferencaGtEcfEmCupons"), Boolean) Else .IcConfirmarDiferencaGtEcfEmCupons = False
                    If rsTemp.Item("Ic_ControlarAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then .IcControlarAtivoPassivoEmContaGerencial = CType(rsTemp.Item("Ic_ControlarAtivoPassivoEmContaGerencial"), Boolean) Else .IcControlarAtivoPassivoEmContaGerencial = False
                    If rsTemp.Item("Ic_DetalharRecebimentosFechamentoCaixa") IsNot DBNull.Value Then .IcDetalharRecebimentosFechamentoCaixa = CType(rsTemp.Item("Ic_DetalharRecebimentosFechamentoCaixa"), Boolean) Else .IcDetalharRecebimentosFechamentoCaixa = False
                    If rsTemp.Item("Ic_EmitirNotaFiscalComValorLiquido") IsNot DBNull.Value Then .IcEmitirNotaFiscalComValorLiquido = CType(rsTemp.Item("Ic_EmitirNotaFiscalComValorLiquido"), Boolean) Else .IcEmitirNotaFiscalComValorLiquido = False
                    If rsTemp.Item("Ic_EmpresaPagaComissao") IsNot DBNull.Value Then .IcEmpresaPagaComissao = CType(rsTemp.Item("Ic_EmpresaPagaComissao"), Boolean) Else .IcEmpresaPagaComissao = False
                    If rsTemp.Item("Ic_ExigidoPAFECF") IsNot DBNull.Value Then .IcExigidoPAFECF = CType(rsTemp.Item("Ic_ExigidoPAFECF"), Boolean) Else .IcExigidoPAFECF = False
                    If rsTemp.Item("No_RegraEmissaoVendaCaixa") IsNot DBNull.Value Then .NoRegraEmissaoVendaCaixa = CType(rsTemp.Item("No_RegraEmissaoVendaCaixa"), Integer) Else .NoRegraEmissaoVendaCaixa = 0
                    If rsTemp.Item("Ic_ExigirDigitacaoContasAPagarNotaEntrada") IsNot DBNull.Value Then .IcExigirDigitacaoContasAPagarNotaEntrada = CType(rsTemp.Item("Ic_ExigirDigitacaoContasAPagarNotaEntrada"), Boolean) Else .IcExigirDigitacaoContasAPagarNotaEntrada = False
                    If rsTemp.Item("Ic_ExigirDigitacaoContrapartidaDespesa") IsNot DBNull.Value Then .IcExigirDigitacaoContrapartidaDespesa = CType(rsTemp.Item("Ic_ExigirDigitacaoContrapartidaDespesa"), Boolean) Else .IcExigirDigitacaoContrapartidaDespesa = False
                    If rsTemp.Item("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then .IcExigirHodometroNaVenda = CType(rsTemp.Item("Ic_ExigirHodometroNaVenda"), Boolean) Else .IcExigirHodometroNaVenda = False
                    If rsTemp.Item("Ic_ExigirInclusaoDeDespesaCompraConsumo") IsNot DBNull.Value Then .IcExigirInclusaoDeDespesaCompraConsumo = CType(rsTemp.Item("Ic_ExigirInclusaoDeDespesaCompraConsumo"), Boolean) Else .IcExigirInclusaoDeDespesaCompraConsumo = False
                    If rsTemp.Item("Ic_ExportaNotaConsumoPisCofins") IsNot DBNull.Value Then .IcExportaNotaConsumoPisCofins = CType(rsTemp.Item("Ic_ExportaNotaConsumoPisCofins"), Boolean) Else .IcExportaNotaConsumoPisCofins = False
                    If rsTemp.Item("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") IsNot DBNull.Value Then .IcExportarItemNfeModelo55DeFaturamentoParaSped = CType(rsTemp.Item("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped"), Boolean) Else .IcExportarItemNfeModelo55DeFaturamentoParaSped = False
                    If rsTemp.Item("Ic_FazerSangriaDeDinheiroPorLancamento") IsNot DBNull.Value Then .IcFazerSangriaDeDinheiroPorLancamento = CType(rsTemp.Item("Ic_FazerSangriaDeDinheiroPorLancamento"), Boolean) Else .IcFazerSangriaDeDinheiroPorLancamento = False
                    If rsTemp.Item("Ic_FecharCaixaAposReducaoZ") IsNot DBNull.Value Then .IcFecharCaixaAposReducaoZ = CType(rsTemp.Item("Ic_FecharCaixaAposReducaoZ"), Boolean) Else .IcFecharCaixaAposReducaoZ = False
                    If rsTemp.Item("Ic_ForcarEanProdutoQuandoCadastrado") IsNot DBNull.Value Then .IcForcarEanProdutoQuandoCadastrado = CType(rsTemp.Item("Ic_ForcarEanProdutoQuandoCadastrado"), Boolean) Else .IcForcarEanProdutoQuandoCadastrado = False
                    If rsTemp.Item("Ic_ImprimirCFComPrecoLiquido") IsNot DBNull.Value Then .IcImprimirCFComPrecoLiquido = CType(rsTemp.Item("Ic_ImprimirCFComPrecoLiquido"), Boolean) Else .IcImprimirCFComPrecoLiquido = False
                    If rsTemp.Item("Ic_IncluirSTNoRegistro54DoSintegra") IsNot DBNull.Value Then .IcIncluirSTNoRegistro54DoSintegra = CType(rsTemp.Item("Ic_IncluirSTNoRegistro54DoSintegra"), Boolean) Else .IcIncluirSTNoRegistro54DoSintegra = False
                    If rsTemp.Item("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") IsNot DBNull.Value Then .IcLancarInadiplenciaPerdidaNoFechamentoDiario = CType(rsTemp.Item("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario"), Boolean) Else .IcLancarInadiplenciaPerdidaNoFechamentoDiario = False
                    If rsTemp.Item("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") IsNot DBNull.Value Then .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = CType(rsTemp.Item("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro"), Boolean) Else .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = False
                    If rsTemp.Item("Ic_MostrarOpcaoLiberacaoBicoNoPDV") IsNot DBNull.Value Then .IcMostrarOpcaoLiberacaoBicoNoPDV = CType(rsTemp.Item("Ic_MostrarOpcaoLiberacaoBicoNoPDV"), Boolean) Else .IcMostrarOpcaoLiberacaoBicoNoPDV = False
                    If rsTemp.Item("Ic_MostrarVencimentoImpressaoCF") IsNot DBNull.Value Then .IcMostrarVencimentoImpressaoCF = CType(rsTemp.Item("Ic_MostrarVencimentoImpressaoCF"), Boolean) Else .IcMostrarVencimentoImpressaoCF = False
                    If rsTemp.Item("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") IsNot DBNull.Value Then .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = CType(rsTemp.Item("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno"), Boolean) Else .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = False
                    If rsTemp.Item("Ic_PermitidoAjustarRecebimentoPorValor") IsNot DBNull.Value Then .IcPermitidoAjustarRecebimentoPorValor = CType(rsTemp.Item("Ic_PermitidoAjustarRecebimentoPorValor"), Boolean) Else .IcPermitidoAjustarRecebimentoPorValor = False
                    If rsTemp.Item("Ic_PermitirAjusteEstoquePorInventario") IsNot DBNull.Value Then .IcPermitirAjusteEstoquePorInventario = CType(rsTemp.Item("Ic_PermitirAjusteEstoquePorInventario"), Boolean) Else .IcPermitirAjusteEstoquePorInventario = False
                    If rsTemp.Item("Ic_PermitirDataFuturaCaixaGeral") IsNot DBNull.Value Then .IcPermitirDataFuturaCaixaGeral = CType(rsTemp.Item("Ic_PermitirDataFuturaCaixaGeral"), Boolean) Else .IcPermitirDataFuturaCaixaGeral = False
                    If rsTemp.Item("Ic_PermitirDescontoCF") IsNot DBNull.Value Then .IcPermitirDescontoCF = CType(rsTemp.Item("Ic_PermitirDescontoCF"), Boolean) Else .IcPermitirDescontoCF = False
                    If rsTemp.Item("Ic_PermitirDescontoItemCF") IsNot DBNull.Value Then .IcPermitirDescontoItemCF = CType(rsTemp.Item("Ic_PermitirDescontoItemCF"), Boolean) Else .IcPermitirDescontoItemCF = False
                    If rsTemp.Item("Ic_PermitirGerarSintegraSemFechamentoDiario") IsNot DBNull.Value Then .IcPermitirGerarSintegraSemFechamentoDiario = CType(rsTemp.Item("Ic_PermitirGerarSintegraSemFechamentoDiario"), Boolean) Else .IcPermitirGerarSintegraSemFechamentoDiario = False
                    If rsTemp.Item("Ic_PermitirLancamentoContaAPagarSemContrapartida") IsNot DBNull.Value Then .IcPermitirLancamentoContaAPagarSemContrapartida = CType(rsTemp.Item("Ic_PermitirLancamentoContaAPagarSemContrapartida"), Boolean) Else .IcPermitirLancamentoContaAPagarSemContrapartida = False
                    If rsTemp.Item("Ic_PermitirLancamentoManualCaixaGeral") IsNot DBNull.Value Then .IcPermitirLancamentoManualCaixaGeral = CType(rsTemp.Item("Ic_PermitirLancamentoManualCaixaGeral"), Boolean) Else .IcPermitirLancamentoManualCaixaGeral = False
                    If rsTemp.Item("Ic_PermitirLancamentoManualContaBanco") IsNot DBNull.Value Then .IcPermitirLancamentoManualContaBanco = CType(rsTemp.Item("Ic_PermitirLancamentoManualContaBanco"), Boolean) Else .IcPermitirLancamentoManualContaBanco = False
                    If rsTemp.Item("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") IsNot DBNull.Value Then .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = CType(rsTemp.Item("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa"), Boolean) Else .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = False
                    If rsTemp.Item("Ic_PermitirTransferenciaAbastecimento") IsNot DBNull.Value Then .IcPermitirTransferenciaAbastecimento = CType(rsTemp.Item("Ic_PermitirTransferenciaAbastecimento"), Boolean) Else .IcPermitirTransferenciaAbastecimento = False
                    If rsTemp.Item("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = CType(rsTemp.Item("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom"), Boolean) Else .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = False
                    If rsTemp.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(rsTemp.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If rsTemp.Item("Ic_UtilizaCartaoIdentificarCliente") IsNot DBNull.Value Then .IcUtilizaCartaoIdentificarCliente = CType(rsTemp.Item("Ic_UtilizaCartaoIdentificarCliente"), Boolean) Else .IcUtilizaCartaoIdentificarCliente = False
                    If rsTemp.Item("Ic_UtilizaColetaDeSangria") IsNot DBNull.Value Then .IcUtilizaColetaDeSangria = CType(rsTemp.Item("Ic_UtilizaColetaDeSangria"), Boolean) Else .IcUtilizaColetaDeSangria = False
                    If rsTemp.Item("Ic_UtilizaTransferenciaEmbalagem") IsNot DBNull.Value Then .IcUtilizaTransferenciaEmbalagem = CType(rsTemp.Item("Ic_UtilizaTransferenciaEmbalagem"), Boolean) Else .IcUtilizaTransferenciaEmbalagem = False
                    If rsTemp.Item("Ic_VerificarCheckSumNoFechamento") IsNot DBNull.Value Then .IcVerificarCheckSumNoFechamento = CType(rsTemp.Item("Ic_VerificarCheckSumNoFechamento"), Boolean) Else .IcVerificarCheckSumNoFechamento = False
                    If rsTemp.Item("Ic_PermitirConciliacaoSeDiaFechado") IsNot DBNull.Value Then .IcPermitirConciliacaoSeDiaFechado = CType(rsTemp.Item("Ic_PermitirConciliacaoSeDiaFechado"), Boolean) Else .IcPermitirConciliacaoSeDiaFechado = False
                    If rsTemp.Item("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") IsNot DBNull.Value Then .IcPerguntarEmitirReducaoZNoFechamentoCaixa = CType(rsTemp.Item("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa"), Boolean) Else .IcPerguntarEmitirReducaoZNoFechamentoCaixa = False
                    If rsTemp.Item("Nm_MensagemBoleta") IsNot DBNull.Value Then .NmMensagemBoleta = CType(rsTemp.Item("Nm_MensagemBoleta"), String) Else .NmMensagemBoleta = String.Empty
                    If rsTemp.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(rsTemp.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If rsTemp.Item("No_MetodoApropriacaoCreditoPisCofins") IsNot DBNull.Value Then .NoMetodoApropriacaoCreditoPisCofins = CType(rsTemp.Item("No_MetodoApropriacaoCreditoPisCofins"), Integer) Else .NoMetodoApropriacaoCreditoPisCofins = 0
                    If rsTemp.Item("No_ModoControleVendaCartao") IsNot DBNull.Value Then .NoModoControleVendaCartao = CType(rsTemp.Item("No_ModoControleVendaCartao"), Integer) Else .NoModoControleVendaCartao = 0
                    If rsTemp.Item("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") IsNot DBNull.Value Then .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = CType(rsTemp.Item("No_OpcaoGeracaoMFeMFDNaAberturaDoMes"), Integer) Else .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = 0
                    If rsTemp.Item("No_RegimeEscrituracao") IsNot DBNull.Value Then .NoRegimeEscrituracao = CType(rsTemp.Item("No_RegimeEscrituracao"), Integer) Else .NoRegimeEscrituracao = 0
                    If rsTemp.Item("No_TipoDescontoPadraoCF") IsNot DBNull.Value Then .NoTipoDescontoPadraoCF = CType(rsTemp.Item("No_TipoDescontoPadraoCF"), Integer) Else .NoTipoDescontoPadraoCF = 0
                    If rsTemp.Item("No_TipoImpressaoBoleta") IsNot DBNull.Value Then .NoTipoImpressaoBoleta = CType(rsTemp.Item("No_TipoImpressaoBoleta"), Integer) Else .NoTipoImpressaoBoleta = 0
                    If rsTemp.Item("No_TipoRegistroICMS") IsNot DBNull.Value Then .NoTipoRegistroICMS = CType(rsTemp.Item("No_TipoRegistroICMS"), Integer) Else .NoTipoRegistroICMS = 0
                    If rsTemp.Item("No_TipoRelatorioAnaliticoDoCaixa") IsNot DBNull.Value Then .NoTipoRelatorioAnaliticoDoCaixa = CType(rsTemp.Item("No_TipoRelatorioAnaliticoDoCaixa"), Integer) Else .NoTipoRelatorioAnaliticoDoCaixa = 0
                    If rsTemp.Item("No_TipoSpedPisCofins") IsNot DBNull.Value Then .NoTipoSpedPisCofins = CType(rsTemp.Item("No_TipoSpedPisCofins"), Integer) Else .NoTipoSpedPisCofins = 0
                    If rsTemp.Item("No_TipoTelaInicialDeVendas") IsNot DBNull.Value Then .NoTipoTelaInicialDeVendas = CType(rsTemp.Item("No_TipoTelaInicialDeVendas"), Integer) Else .NoTipoTelaInicialDeVendas = 0
                    If rsTemp.Item("No_TipoTributacaoFederal") IsNot DBNull.Value Then .NoTipoTributacaoFederal = CType(rsTemp.Item("No_TipoTributacaoFederal"), Integer) Else .NoTipoTributacaoFederal = 0
                    If rsTemp.Item("No_UltimoNsuDeNfe") IsNot DBNull.Value Then .NoUltimoNsuDeNfe = CType(rsTemp.Item("No_UltimoNsuDeNfe"), Integer) Else .NoUltimoNsuDeNfe = 0
                    ' Qt_ counts with a Byte target hold 0 through 255; a larger stored count
                    ' makes CType throw OverflowException rather than cap the value.
                    If rsTemp.Item("Qt_BloqAutCredito") IsNot DBNull.Value Then .QtBloqAutCredito = CType(rsTemp.Item("Qt_BloqAutCredito"), Byte) Else .QtBloqAutCredito = 0
                    If rsTemp.Item("Qt_CanCredito") IsNot DBNull.Value Then .QtCanCredito = CType(rsTemp.Item("Qt_CanCredito"), Byte) Else .QtCanCredito = 0
                    ' The three balance character counts that follow use Integer rather than Byte,
                    ' so they accept much larger values than the Byte counts nearby.
                    If rsTemp.Item("Qt_CaracterPesoBalanca") IsNot DBNull.Value Then .QtCaracterPesoBalanca = CType(rsTemp.Item("Qt_CaracterPesoBalanca"), Integer) Else .QtCaracterPesoBalanca = 0
                    If rsTemp.Item("Qt_CaractersCodigoProdutoBalanca") IsNot DBNull.Value Then .QtCaractersCodigoProdutoBalanca = CType(rsTemp.Item("Qt_CaractersCodigoProdutoBalanca"), Integer) Else .QtCaractersCodigoProdutoBalanca = 0
                    If rsTemp.Item("Qt_CaracterValorTotalBalanca") IsNot DBNull.Value Then .QtCaracterValorTotalBalanca = CType(rsTemp.Item("Qt_CaracterValorTotalBalanca"), Integer) Else .QtCaracterValorTotalBalanca = 0
                    If rsTemp.Item("Qt_CarCob1") IsNot DBNull.Value Then .QtCarCob1 = CType(rsTemp.Item("Qt_CarCob1"), Byte) Else .QtCarCob1 = 0
                    If rsTemp.Item("Qt_CarCob2") IsNot DBNull.Value Then .QtCarCob2 = CType(rsTemp.Item("Qt_CarCob2"), Byte) Else .QtCarCob2 = 0
                    If rsTemp.Item("Qt_CarCob3") IsNot DBNull.Value Then .QtCarCob3 = CType(rsTemp.Item("Qt_CarCob3"), Byte) Else .QtCarCob3 = 0
                    If rsTemp.Item("Qt_DiasAtrasoPermitirLibCredito") IsNot DBNull.Value Then .QtDiasAtrasoPermitirLibCredito = CType(rsTemp.Item("Qt_DiasAtrasoPermitirLibCredito"), Byte) Else .QtDiasAtrasoPermitirLibCredito = 0
                    If rsTemp.Item("Qt_DiasCompensacaoChequeLimiteCredito") IsNot DBNull.Value Then .QtDiasCompensacaoChequeLimiteCredito = CType(rsTemp.Item("Qt_DiasCompensacaoChequeLimiteCredito"), Integer) Else .QtDiasCompensacaoChequeLimiteCredito = 0
                    If rsTemp.Item("Qt_DiasConCobIns") IsNot DBNull.Value Then .QtDiasConCobIns = CType(rsTemp.Item("Qt_DiasConCobIns"), Integer) Else .QtDiasConCobIns = 0
                    If rsTemp.Item("Qt_DiasPermitidoAbrirCaixaAntigo") IsNot DBNull.Value Then .QtDiasPermitidoAbrirCaixaAntigo = CType(rsTemp.Item("Qt_DiasPermitidoAbrirCaixaAntigo"), Integer) Else .QtDiasPermitidoAbrirCaixaAntigo = 0
                    If rsTemp.Item("Qt_DiasPermitirMovimentoAposUltimoFechamento") IsNot DBNull.Value Then .QtDiasPermitirMovimentoAposUltimoFechamento = CType(rsTemp.Item("Qt_DiasPermitirMovimentoAposUltimoFechamento"), Integer) Else .QtDiasPermitirMovimentoAposUltimoFechamento = 0
                    ' Stored as Byte, so day counts up to 255 convert. For example, 365 would
                    ' raise OverflowException and no object would be returned.
                    If rsTemp.Item("Qt_DiasSemCobrarJuros") IsNot DBNull.Value Then .QtDiasSemCobrarJuros = CType(rsTemp.Item("Qt_DiasSemCobrarJuros"), Byte) Else .QtDiasSemCobrarJuros = 0
                    If rsTemp.Item("Qt_MaximaMostrarAbastecimentosPendentes") IsNot DBNull.Value Then .QtMaximaMostrarAbastecimentosPendentes = CType(rsTemp.Item("Qt_MaximaMostrarAbastecimentosPendentes"), Integer) Else .QtMaximaMostrarAbastecimentosPendentes = 0
                    If rsTemp.Item("Qt_MaximaTransfEmbalagem") IsNot DBNull.Value Then .QtMaximaTransfEmbalagem = CType(rsTemp.Item("Qt_MaximaTransfEmbalagem"), Integer) Else .QtMaximaTransfEmbalagem = 0
                    If rsTemp.Item("Qt_MaximoAbastecimentoPorCupom") IsNot DBNull.Value Then .QtMaximoAbastecimentoPorCupom = CType(rsTemp.Item("Qt_MaximoAbastecimentoPorCupom"), Integer) Else .QtMaximoAbastecimentoPorCupom = 0
                    If rsTemp.Item("Qt_ProAdmCobranca") IsNot DBNull.Value Then .QtProAdmCobranca = CType(rsTemp.Item("Qt_ProAdmCobranca"), Byte) Else .QtProAdmCobranca = 0
                    If rsTemp.Item("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") IsNot DBNull.Value Then .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = CType(rsTemp.Item("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica"), Integer) Else .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = 0
                    ' Rates come through as Decimal with no rounding or scaling applied here, so
                    ' the stored precision is preserved. A null rate becomes zero, the same as a
                    ' rate actually stored as zero.
                    If rsTemp.Item("Tx_Cofins") IsNot DBNull.Value Then .TxCofins = CType(rsTemp.Item("Tx_Cofins"), Decimal) Else .TxCofins = 0.0000
                    If rsTemp.Item("Tx_ComissaoPadrao") IsNot DBNull.Value Then .TxComissaoPadrao = CType(rsTemp.Item("Tx_ComissaoPadrao"), Decimal) Else .TxComissaoPadrao = 0.0000
                    If rsTemp.Item("Tx_Iss") IsNot DBNull.Value Then .TxIss = CType(rsTemp.Item("Tx_Iss"), Decimal) Else .TxIss = 0.0000
                    If rsTemp.Item("Tx_MargemTransferenciaEmbalagemMaxima") IsNot DBNull.Value Then .TxMargemTransferenciaEmbalagemMaxima = CType(rsTemp.Item("Tx_MargemTransferenciaEmbalagemMaxima"), Decimal) Else .TxMargemTransferenciaEmbalagemMaxima = 0.0000
                    If rsTemp.Item("Tx_MargemTransferenciaEmbalagemMinima") IsNot DBNull.Value Then .TxMargemTransferenciaEmbalagemMinima = CType(rsTemp.Item("Tx_MargemTransferenciaEmbalagemMinima"), Decimal) Else .TxMargemTransferenciaEmbalagemMinima = 0.0000
                    If rsTemp.Item("Tx_MaxPerdaSobra") IsNot DBNull.Value Then .TxMaxPerdaSobra = CType(rsTemp.Item("Tx_MaxPerdaSobra"), Decimal) Else .TxMaxPerdaSobra = 0.0000
                    If rsTemp.Item("Tx_Mora") IsNot DBNull.Value Then .TxMora = CType(rsTemp.Item("Tx_Mora"), Decimal) Else .TxMora = 0.0000
                    If rsTemp.Item("Tx_Pis") IsNot DBNull.Value Then .TxPis = CType(rsTemp.Item("Tx_Pis"), Decimal) Else .TxPis = 0.0000
                    ' Monetary values use Decimal like the rates above. A null becomes zero, which
                    ' callers cannot tell apart from a stored zero amount.
                    If rsTemp.Item("Vl_ChequeMaior") IsNot DBNull.Value Then .VlChequeMaior = CType(rsTemp.Item("Vl_ChequeMaior"), Decimal) Else .VlChequeMaior = 0.0000
                    If rsTemp.Item("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") IsNot DBNull.Value Then .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = CType(rsTemp.Item("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta"), Decimal) Else .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = 0.0000
                    If rsTemp.Item("Vl_DespesaBoleta") IsNot DBNull.Value Then .VlDespesaBoleta = CType(rsTemp.Item("Vl_DespesaBoleta"), Decimal) Else .VlDespesaBoleta = 0.0000
                    If rsTemp.Item("Vl_PadraoLimiteCreditoCliente") IsNot DBNull.Value Then .VlPadraoLimiteCreditoCliente = CType(rsTemp.Item("Vl_PadraoLimiteCreditoCliente"), Decimal) Else .VlPadraoLimiteCreditoCliente = 0.0000
                    If rsTemp.Item("Ic_UtilizaFluxoDeCaixa") IsNot DBNull.Value Then .IcUtilizaFluxoDeCaixa = CType(rsTemp.Item("Ic_UtilizaFluxoDeCaixa"), Boolean) Else .IcUtilizaFluxoDeCaixa = False
                    If rsTemp.Item("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") IsNot DBNull.Value Then .IcValidarFechamentoCartaoComCaixasNoFechamento = CType(rsTemp.Item("Ic_ValidarFechamentoCartaoComCaixasNoFechamento"), Boolean) Else .IcValidarFechamentoCartaoComCaixasNoFechamento = False
                    If rsTemp.Item("No_ModoMostrarPendenciaNoAcertoAbastecimento") IsNot DBNull.Value Then .NoModoMostrarPendenciaNoAcertoAbastecimento = CType(rsTemp.Item("No_ModoMostrarPendenciaNoAcertoAbastecimento"), Integer) Else .NoModoMostrarPendenciaNoAcertoAbastecimento = 0
                    ' Text identifiers from here on are copied as stored, with no trimming, so
                    ' trailing spaces from fixed-width columns remain in the property.
                    If rsTemp.Item("Ds_RNTRC") IsNot DBNull.Value Then .DsRNTRC = CType(rsTemp.Item("Ds_RNTRC"), String) Else .DsRNTRC = String.Empty
                    ' The document number is kept as text exactly as stored; no formatting, digit
                    ' stripping or check-digit validation happens here.
                    If rsTemp.Item("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = CType(rsTemp.Item("Cd_CgcCpf"), String) Else .CdCgcCpf = String.Empty
                    If rsTemp.Item("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = CType(rsTemp.Item("Nm_Fantasia"), String) Else .NmFantasia = String.Empty
                    If rsTemp.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CType(rsTemp.Item("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If rsTemp.Item("Ic_PermitirAlterarNotaFaturamento") IsNot DBNull.Value Then .IcPermitirAlterarNotaFaturamento = CType(rsTemp.Item("Ic_PermitirAlterarNotaFaturamento"), Boolean) Else .IcPermitirAlterarNotaFaturamento = False
                    If rsTemp.Item("Ic_PermitirSomenteCaixaSequencial1") IsNot DBNull.Value Then .IcPermitirSomenteCaixaSequencial1 = CType(rsTemp.Item("Ic_PermitirSomenteCaixaSequencial1"), Boolean) Else .IcPermitirSomenteCaixaSequencial1 = False
                    If rsTemp.Item("Ic_ExportarNotaDeEntradaSemCredito") IsNot DBNull.Value Then .IcExportarNotaDeEntradaSemCredito = CType(rsTemp.Item("Ic_ExportarNotaDeEntradaSemCredito"), Boolean) Else .IcExportarNotaDeEntradaSemCredito = False
                    If rsTemp.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado") IsNot DBNull.Value Then .IcPermitirCupomAcertadoParaClienteBloqueado = CType(rsTemp.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado"), Boolean) Else .IcPermitirCupomAcertadoParaClienteBloqueado = False
                    If rsTemp.Item("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = CType(rsTemp.Item("Cd_IEstRg"), String) Else .CdIEstRg = String.Empty
                    ' The e-mail address is copied unchanged, and an empty string here may mean
                    ' either a null column or an empty stored value.
                    If rsTemp.Item("Nm_EMail") IsNot DBNull.Value Then .NmEMail = CType(rsTemp.Item("Nm_EMail"), String) Else .NmEMail = String.Empty
                    If rsTemp.Item("Cd_TipoApuracaoPisCofins") IsNot DBNull.Value Then .CdTipoApuracaoPisCofins = CType(rsTemp.Item("Cd_TipoApuracaoPisCofins"), Integer) Else .CdTipoApuracaoPisCofins = 0
                    If rsTemp.Item("Ds_SerieCertificadoNfe") IsNot DBNull.Value Then .DsSerieCertificadoNfe = CType(rsTemp.Item("Ds_SerieCertificadoNfe"), String) Else .DsSerieCertificadoNfe = String.Empty
                    ' This Fl_ column uses a Boolean target like Fl_EmitirNfServicosDeCupom, not
                    ' Byte, so nonzero stored numbers become True.
                    If rsTemp.Item("Fl_ControlarLimiteCreditoVendaCheque") IsNot DBNull.Value Then .FlControlarLimiteCreditoVendaCheque = CType(rsTemp.Item("Fl_ControlarLimiteCreditoVendaCheque"), Boolean) Else .FlControlarLimiteCreditoVendaCheque = False
                    If rsTemp.Item("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") IsNot DBNull.Value Then .QtAbastecimentoPorCupomEmEmissaoAutomatica = CType(rsTemp.Item("Qt_AbastecimentoPorCupomEmEmissaoAutomatica"), Integer) Else .QtAbastecimentoPorCupomEmEmissaoAutomatica = 0
                    If rsTemp.Item("No_ModoAjusteKardexComLmc") IsNot DBNull.Value Then .NoModoAjusteKardexComLmc = CType(rsTemp.Item("No_ModoAjusteKardexComLmc"), Integer) Else .NoModoAjusteKardexComLmc = 0
                    If rsTemp.Item("Ic_PermitirIncluirChequeTrocoNoTroco") IsNot DBNull.Value Then .IcPermitirIncluirChequeTrocoNoTroco = CType(rsTemp.Item("Ic_PermitirIncluirChequeTrocoNoTroco"), Boolean) Else .IcPermitirIncluirChequeTrocoNoTroco = False
                    If rsTemp.Item("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") IsNot DBNull.Value Then .IcExigirDataAbastecimentoIgualDataDoCaixa = CType(rsTemp.Item("Ic_ExigirDataAbastecimentoIgualDataDoCaixa"), Boolean) Else .IcExigirDataAbastecimentoIgualDataDoCaixa = False
                    If rsTemp.Item("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") IsNot DBNull.Value Then .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = CType(rsTemp.Item("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral"), Boolean) Else .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = False
                    If rsTemp.Item("Ic_VendeCombustiveis") IsNot DBNull.Value Then .IcVendeCombustiveis = CType(rsTemp.Item("Ic_VendeCombustiveis"), Boolean) Else .IcVendeCombustiveis = False
                    If rsTemp.Item("No_ModoCalcularAcumuloVeiculo") IsNot DBNull.Value Then .NoModoCalcularAcumuloVeiculo = CType(rsTemp.Item("No_ModoCalcularAcumuloVeiculo"), Integer) Else .NoModoCalcularAcumuloVeiculo = 0
                    ' The last three No_ columns follow the same Integer rule: a null gives 0, and
                    ' a value outside the Integer range throws, just as for the codes above.
                    If rsTemp.Item("No_Atualizacao") IsNot DBNull.Value Then .NoAtualizacao = CType(rsTemp.Item("No_Atualizacao"), Integer) Else .NoAtualizacao = 0
                    If rsTemp.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = CType(rsTemp.Item("No_BDFezAtualizacao"), Integer) Else .NoBDFezAtualizacao = 0
                    If rsTemp.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(rsTemp.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                ' The object is handed to novoItem only after every property has been filled. A
                ' conversion exception above leaves novoItem as Nothing and exits through Catch,
                ' so a partly filled object is never returned.
                novoItem = novaEmpresa
            End If

        Catch ex As Exception
            ' Every exception, whether ErroGenericoException from the permission check, a lookup
            ' failure, or InvalidCastException or OverflowException from conversion, is passed on
            ' to the caller as the same object. Finally runs before it leaves the method.
            Throw ex
        Finally
            ' Runs on success, on "not found" and on any exception. The Nothing guard covers
            ' failures that happen before the DAL has returned a reader.
            If rsTemp IsNot Nothing Then rsTemp.Close()
        End Try

        ' Either the populated object or Nothing when the query returned no row, so every caller
        ' must check for Nothing before reading properties.
        Return novoItem
    End Function

#End Region

End Class
