' Writes the settings held by an EmpresaUsuariaBO back to the database in one parameterised
' update. _alterar asks _consultarComandoAtualizar for a command bound to the caller's
' BDados.Conexao and fills each named parameter from the matching property. It then runs
' ExecuteNonQuery exactly once, after the last assignment. Each property goes through one of four
' tests: IsNot Nothing, <> Nothing, <> String.Empty or IsDBNull. The test chosen decides whether
' an empty string, a zero or a default date is stored as itself or as NULL. The caller owns the
' connection's lifetime, and SqlClient is imported here for the SqlException that the execution
' step catches and wraps in ExecuteSqlException.
Imports System.Data.SqlClient

Partial Public Class EmpresaUsuariaDALSqlServer
    Implements IEmpresaUsuariaDAL

    ''' <summary>
    ''' Copies every setting held in EmpresaUsuariaBO into the update command's parameters and
    ''' executes it once. Each parameter is filled from the object on every call, with no comparison
    ''' against stored values. A field left at its default therefore reaches the database as NULL or
    ''' as that default, following the check used for it below.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO) Implements IEmpresaUsuariaDAL._alterar
        ' The command and its named parameters come from _consultarComandoAtualizar on the
        ' caller's connection. Every name assigned below must be one of its parameters, or the
        ' parameter collection's indexer throws. This method neither opens nor closes the
        ' connection, so BDados.Conexao must be usable when ExecuteNonQuery runs.
        Dim cmd As System.Data.Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        ' EmpresaUsuariaBO must not be Nothing, because the first member access inside this With
        ' block would throw NullReferenceException before any parameter is set. Neither ByRef
        ' argument is reassigned here.
        With EmpresaUsuariaBO
            'Alterar Parametros
            If .CdAtividadeEconomica IsNot Nothing Then
                ' If CdAtividadeEconomica is a nullable number rather than a String, IsNot Nothing
                ' tests HasValue. A code of 0 that is present is then sent as 0, and only an empty
                ' nullable produces NULL. Nothing is converted in this method, so a value that
                ' does not suit the parameter's type is only found out when the command runs.
                cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
            Else
                ' System.Convert.DBNull is DBNull.Value, the marker ADO.NET sends to the server as
                ' SQL NULL.
                cmd.Parameters("@Cd_AtividadeEconomica").Value = System.Convert.DBNull
            End If
            ' IsDBNull is True only when the property holds DBNull.Value itself. A value-type
            ' property is boxed and never tests as DBNull, so its value is always written, 0 or
            ' False included. A Nothing also fails this test and is passed on as the parameter
            ' value.
            If Not IsDBNull(.CdBancoEmissaoBoleta) Then
                ' Under this rule CdBancoEmissaoBoleta = 12 goes out as 12, and 0 goes out as 0.
                ' There is no zero-to-NULL step here, unlike the codes tested with <> Nothing
                ' further down.
                cmd.Parameters("@Cd_BancoEmissaoBoleta").Value = .CdBancoEmissaoBoleta
            Else
                cmd.Parameters("@Cd_BancoEmissaoBoleta").Value = System.Convert.DBNull
            End If
            ' CdContaContAcreFatura, CdContaContDesFatura and CdContaContJurosRecebidos are filled
            ' independently of one another. Nothing here requires them to differ or to be set
            ' together. Two of them may carry the same code, and one may be NULL while the others
            ' are not.
            If Not IsDBNull(.CdContaContAcreFatura) Then
                cmd.Parameters("@Cd_ContaContAcreFatura").Value = .CdContaContAcreFatura
            Else
                cmd.Parameters("@Cd_ContaContAcreFatura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdContaContDesFatura) Then
                ' Each property is read twice, once by the test and once by the assignment. A
                ' getter that computes its value on every read therefore runs twice for each
                ' block.
                cmd.Parameters("@Cd_ContaContDesFatura").Value = .CdContaContDesFatura
            Else
                cmd.Parameters("@Cd_ContaContDesFatura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdContaContJurosRecebidos) Then
                cmd.Parameters("@Cd_ContaContJurosRecebidos").Value = .CdContaContJurosRecebidos
            Else
                cmd.Parameters("@Cd_ContaContJurosRecebidos").Value = System.Convert.DBNull
            End If
            ' The three null checks used in this method treat an empty string differently. IsNot
            ' Nothing keeps "" as "", <> Nothing and <> String.Empty turn it into NULL, and
            ' IsDBNull never does. Changing the check on a field changes what gets stored for
            ' empty and zero values.
            If .CdContaGerencialEstoque IsNot Nothing Then
                cmd.Parameters("@Cd_ContaGerencialEstoque").Value = .CdContaGerencialEstoque
            Else
                cmd.Parameters("@Cd_ContaGerencialEstoque").Value = System.Convert.DBNull
            End If
            ' With a value of 0, CdContaGerencialInadiplencia is stored as 0 by this IsDBNull
            ' test. CdContaGerencialTaxaVendaComCartao just below, if it is numeric, turns the
            ' same 0 into NULL. Copying one block's test onto another changes what the column
            ' receives.
            If Not IsDBNull(.CdContaGerencialInadiplencia) Then
                cmd.Parameters("@Cd_ContaGerencialInadiplencia").Value = .CdContaGerencialInadiplencia
            Else
                cmd.Parameters("@Cd_ContaGerencialInadiplencia").Value = System.Convert.DBNull
            End If
            ' Comparing with Nothing compares with the type's default value. For a numeric
            ' property that default is 0, so a code of 0 is written as NULL and a code of 12 is
            ' written as 12. A real code of 0 can never be stored through this method.
            If .CdContaGerencialTaxaVendaComCartao <> Nothing Then
                cmd.Parameters("@Cd_ContaGerencialTaxaVendaComCartao").Value = .CdContaGerencialTaxaVendaComCartao
            Else
                cmd.Parameters("@Cd_ContaGerencialTaxaVendaComCartao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdContaPerdaEvaporacao) Then
                cmd.Parameters("@Cd_ContaPerdaEvaporacao").Value = .CdContaPerdaEvaporacao
            Else
                cmd.Parameters("@Cd_ContaPerdaEvaporacao").Value = System.Convert.DBNull
            End If
            ' CdCrc is sent exactly as held, with spaces, letters or leading zeros intact. For a
            ' String, " 0012" reaches the parameter as " 0012", since this method does no
            ' trimming, padding or formatting.
            If .CdCrc IsNot Nothing Then
                cmd.Parameters("@Cd_Crc").Value = .CdCrc
            Else
                cmd.Parameters("@Cd_Crc").Value = System.Convert.DBNull
            End If
            ' Follows the same default-to-NULL rule. If the property is numeric, 0 is stored as
            ' NULL and any other number is stored as given.
            If .CdFornecedorContador <> Nothing Then
                cmd.Parameters("@Cd_FornecedorContador").Value = .CdFornecedorContador
            Else
                cmd.Parameters("@Cd_FornecedorContador").Value = System.Convert.DBNull
            End If
            ' Take numeric properties with CdFornecedorContador = 7 and
            ' CdFornecedorEscritorioContabilidade = 0. The previous block sends 7, and this one
            ' sends NULL because 0 equals the numeric default.
            If .CdFornecedorEscritorioContabilidade <> Nothing Then
                cmd.Parameters("@Cd_FornecedorEscritorioContabilidade").Value = .CdFornecedorEscritorioContabilidade
            Else
                cmd.Parameters("@Cd_FornecedorEscritorioContabilidade").Value = System.Convert.DBNull
            End If
            If .CdGrupoClientePadrao <> Nothing Then
                cmd.Parameters("@Cd_GrupoClientePadrao").Value = .CdGrupoClientePadrao
            Else
                cmd.Parameters("@Cd_GrupoClientePadrao").Value = System.Convert.DBNull
            End If
            ' A CdPessoaUsuaria equal to its type's default is sent as NULL, not as that default.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            ' If this property is a String, <> Nothing also matches "", so an empty value becomes
            ' NULL. If it is numeric, 0 becomes NULL instead.
            If .NoOpcaoTributacaoReceitaFederal <> Nothing Then
                cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
            Else
                cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = System.Convert.DBNull
            End If
            ' The three CdTipoContaAReceberFaturamento codes use IsDBNull, so for numeric
            ' properties a value of 0 is stored as 0. Only a property returning DBNull.Value gives
            ' NULL. CdTipoLanCCBancariaDeposito a few blocks down uses <> Nothing instead, and
            ' there the same 0 becomes NULL.
            If Not IsDBNull(.CdTipoContaAReceberFaturamentoCartaFrete) Then
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoCartaFrete").Value = .CdTipoContaAReceberFaturamentoCartaFrete
            Else
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoCartaFrete").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdTipoContaAReceberFaturamentoVale) Then
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVale").Value = .CdTipoContaAReceberFaturamentoVale
            Else
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVale").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdTipoContaAReceberFaturamentoVendaCartao) Then
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVendaCartao").Value = .CdTipoContaAReceberFaturamentoVendaCartao
            Else
                cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVendaCartao").Value = System.Convert.DBNull
            End If
            ' Zero, or "" for a string, is the value that maps to NULL here. Callers that want the
            ' column cleared must leave the property at its default.
            If .CdTipoLanCCBancariaDeposito <> Nothing Then
                cmd.Parameters("@Cd_TipoLanCCBancariaDeposito").Value = .CdTipoLanCCBancariaDeposito
            Else
                cmd.Parameters("@Cd_TipoLanCCBancariaDeposito").Value = System.Convert.DBNull
            End If
            ' CdTipoNfFaturamento and CdTipoRecebimentoChequeTroco go back to the <> Nothing test.
            ' For numeric properties a 0 here becomes NULL, while a 0 in the
            ' CdTipoContaAReceberFaturamento codes above is stored as 0.
            If .CdTipoNfFaturamento <> Nothing Then
                cmd.Parameters("@Cd_TipoNfFaturamento").Value = .CdTipoNfFaturamento
            Else
                cmd.Parameters("@Cd_TipoNfFaturamento").Value = System.Convert.DBNull
            End If
            If .CdTipoRecebimentoChequeTroco <> Nothing Then
                cmd.Parameters("@Cd_TipoRecebimentoChequeTroco").Value = .CdTipoRecebimentoChequeTroco
            Else
                cmd.Parameters("@Cd_TipoRecebimentoChequeTroco").Value = System.Convert.DBNull
            End If
            ' Text checked with IsNot Nothing keeps an empty string as an empty string. Only
            ' Nothing becomes NULL.
            If .DsMensagemFatura IsNot Nothing Then
                cmd.Parameters("@Ds_MensagemFatura").Value = .DsMensagemFatura
            Else
                cmd.Parameters("@Ds_MensagemFatura").Value = System.Convert.DBNull
            End If
            ' DsMensagemPDV, like the other Ds_ texts in this run, is not trimmed, shortened or
            ' checked for length here. A text longer than the parameter or column allows is dealt
            ' with when the command runs, not by this method.
            If .DsMensagemPDV IsNot Nothing Then
                cmd.Parameters("@Ds_MensagemPDV").Value = .DsMensagemPDV
            Else
                cmd.Parameters("@Ds_MensagemPDV").Value = System.Convert.DBNull
            End If
            If .DsObservacaoChequeEmitido IsNot Nothing Then
                cmd.Parameters("@Ds_ObservacaoChequeEmitido").Value = .DsObservacaoChequeEmitido
            Else
                cmd.Parameters("@Ds_ObservacaoChequeEmitido").Value = System.Convert.DBNull
            End If
            If .DsPerfilSped IsNot Nothing Then
                cmd.Parameters("@Ds_PerfilSped").Value = .DsPerfilSped
            Else
                cmd.Parameters("@Ds_PerfilSped").Value = System.Convert.DBNull
            End If
            ' DsReceitaPadraoCofinsM605 and DsReceitaPadraoPisM205 go into two separate parameters
            ' with no check between them. Setting one to Nothing and the other to a value stores
            ' NULL in one column and the value in the other.
            If .DsReceitaPadraoCofinsM605 IsNot Nothing Then
                cmd.Parameters("@Ds_ReceitaPadraoCofinsM605").Value = .DsReceitaPadraoCofinsM605
            Else
                cmd.Parameters("@Ds_ReceitaPadraoCofinsM605").Value = System.Convert.DBNull
            End If
            If .DsReceitaPadraoPisM205 IsNot Nothing Then
                cmd.Parameters("@Ds_ReceitaPadraoPisM205").Value = .DsReceitaPadraoPisM205
            Else
                cmd.Parameters("@Ds_ReceitaPadraoPisM205").Value = System.Convert.DBNull
            End If
            ' DsTextoFinalCF may contain line breaks or any other characters, and they are sent
            ' unchanged. The value travels as a parameter value and is never joined into the
            ' command text.
            If .DsTextoFinalCF IsNot Nothing Then
                cmd.Parameters("@Ds_TextoFinalCF").Value = .DsTextoFinalCF
            Else
                cmd.Parameters("@Ds_TextoFinalCF").Value = System.Convert.DBNull
            End If
            If .DsTituloColunaResumoRecebimentosCaixa IsNot Nothing Then
                cmd.Parameters("@Ds_TituloColunaResumoRecebimentosCaixa").Value = .DsTituloColunaResumoRecebimentosCaixa
            Else
                cmd.Parameters("@Ds_TituloColunaResumoRecebimentosCaixa").Value = System.Convert.DBNull
            End If
            ' For a Date property, Nothing means the type's default, 01/01/0001 00:00:00. An unset
            ' date is therefore written as NULL and any other date is sent unchanged. SQL Server's
            ' datetime type starts in 1753, so sending that default to such a column would be
            ' rejected.
            If .DtInicialContEstoque <> Nothing Then
                cmd.Parameters("@Dt_InicialContEstoque").Value = .DtInicialContEstoque
            Else
                cmd.Parameters("@Dt_InicialContEstoque").Value = System.Convert.DBNull
            End If
            ' An unset date, holding the Date default, becomes NULL. Any real date, including
            ' midnight of a given day, is written as is.
            If .DtInicioControleAtivoPassivoEmContaGerencial <> Nothing Then
                cmd.Parameters("@Dt_InicioControleAtivoPassivoEmContaGerencial").Value = .DtInicioControleAtivoPassivoEmContaGerencial
            Else
                cmd.Parameters("@Dt_InicioControleAtivoPassivoEmContaGerencial").Value = System.Convert.DBNull
            End If
            ' A last-run date of 01/01/0001 is stored as NULL, not as year 1. To clear this
            ' column, set the property back to the Date default.
            If .DtUltimaRotinaDiaria <> Nothing Then
                cmd.Parameters("@Dt_UltimaRotinaDiaria").Value = .DtUltimaRotinaDiaria
            Else
                cmd.Parameters("@Dt_UltimaRotinaDiaria").Value = System.Convert.DBNull
            End If
            ' Follows the same Date-default-to-NULL rule as the other date fields. Any other
            ' value, even one far in the past, is sent unchanged.
            If .DtUltimoFechamento <> Nothing Then
                cmd.Parameters("@Dt_UltimoFechamento").Value = .DtUltimoFechamento
            Else
                cmd.Parameters("@Dt_UltimoFechamento").Value = System.Convert.DBNull
            End If
            ' DtUltimoFechamento and DtUltimoFechamentoFiscal are tested separately, so one can be
            ' stored as NULL while the other keeps a date. Nothing here checks that one is not
            ' later than the other.
            If .DtUltimoFechamentoFiscal <> Nothing Then
                cmd.Parameters("@Dt_UltimoFechamentoFiscal").Value = .DtUltimoFechamentoFiscal
            Else
                cmd.Parameters("@Dt_UltimoFechamentoFiscal").Value = System.Convert.DBNull
            End If
            ' Any time of day held by DtUltimoVerificacaoAbastecimentoRemanescente is kept. The
            ' value is not cut back to midnight before it is sent.
            If .DtUltimoVerificacaoAbastecimentoRemanescente <> Nothing Then
                cmd.Parameters("@Dt_UltimoVerificacaoAbastecimentoRemanescente").Value = .DtUltimoVerificacaoAbastecimentoRemanescente
            Else
                cmd.Parameters("@Dt_UltimoVerificacaoAbastecimentoRemanescente").Value = System.Convert.DBNull
            End If
            ' If this flag property is a Boolean, False is written as False, never as NULL,
            ' because IsDBNull(False) is False.
            If Not IsDBNull(.FlBloqAutCredito) Then
                cmd.Parameters("@Fl_BloqAutCredito").Value = .FlBloqAutCredito
            Else
                cmd.Parameters("@Fl_BloqAutCredito").Value = System.Convert.DBNull
            End If
            ' The Fl_ flags from here to @Fl_SempreConsultarCheque are handed over exactly as the
            ' properties return them. This method does no mapping between True/False and any text
            ' or number code. The parameter's declared type must therefore accept whatever the
            ' property holds.
            If Not IsDBNull(.FlCanCredito) Then
                cmd.Parameters("@Fl_CanCredito").Value = .FlCanCredito
            Else
                cmd.Parameters("@Fl_CanCredito").Value = System.Convert.DBNull
            End If
            ' FlCarCob1 to FlCarCob3 are written here, and QtCarCob1 to QtCarCob3 are written much
            ' further down. Each flag and its count are set independently, so a flag of False
            ' still stores its count unchanged. FlBloqAutCredito and FlCanCredito relate to
            ' QtBloqAutCredito and QtCanCredito in the same way.
            If Not IsDBNull(.FlCarCob1) Then
                cmd.Parameters("@Fl_CarCob1").Value = .FlCarCob1
            Else
                cmd.Parameters("@Fl_CarCob1").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob2) Then
                cmd.Parameters("@Fl_CarCob2").Value = .FlCarCob2
            Else
                cmd.Parameters("@Fl_CarCob2").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob3) Then
                cmd.Parameters("@Fl_CarCob3").Value = .FlCarCob3
            Else
                cmd.Parameters("@Fl_CarCob3").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlEmitirNfServicosDeCupom) Then
                cmd.Parameters("@Fl_EmitirNfServicosDeCupom").Value = .FlEmitirNfServicosDeCupom
            Else
                cmd.Parameters("@Fl_EmitirNfServicosDeCupom").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlImpNfFechamento) Then
                cmd.Parameters("@Fl_ImpNfFechamento").Value = .FlImpNfFechamento
            Else
                cmd.Parameters("@Fl_ImpNfFechamento").Value = System.Convert.DBNull
            End If
            ' FlProAdmCobranca and QtProAdmCobranca are also written separately. Changing the flag
            ' has no effect on the quantity sent for @Qt_ProAdmCobranca.
            If Not IsDBNull(.FlProAdmCobranca) Then
                cmd.Parameters("@Fl_ProAdmCobranca").Value = .FlProAdmCobranca
            Else
                cmd.Parameters("@Fl_ProAdmCobranca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlSempreConsultarCheque) Then
                cmd.Parameters("@Fl_SempreConsultarCheque").Value = .FlSempreConsultarCheque
            Else
                cmd.Parameters("@Fl_SempreConsultarCheque").Value = System.Convert.DBNull
            End If
            ' Ic_ indicators follow the IsDBNull rule. Only a property holding DBNull.Value itself
            ' becomes NULL.
            If Not IsDBNull(.IcAceitarChClienteCreditoADefinir) Then
                cmd.Parameters("@Ic_AceitarChClienteCreditoADefinir").Value = .IcAceitarChClienteCreditoADefinir
            Else
                cmd.Parameters("@Ic_AceitarChClienteCreditoADefinir").Value = System.Convert.DBNull
            End If
            ' Every block from here to @Ic_PermitirConciliacaoSeDiaFechado uses the IsDBNull test,
            ' including the No_ numbers mixed in among the Ic_ flags. None of them maps False or 0
            ' to NULL.
            If Not IsDBNull(.IcAceitarChClienteNaoAutorizado) Then
                cmd.Parameters("@Ic_AceitarChClienteNaoAutorizado").Value = .IcAceitarChClienteNaoAutorizado
            Else
                cmd.Parameters("@Ic_AceitarChClienteNaoAutorizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitarChPreClienteNaoCadastrado) Then
                cmd.Parameters("@Ic_AceitarChPreClienteNaoCadastrado").Value = .IcAceitarChPreClienteNaoCadastrado
            Else
                cmd.Parameters("@Ic_AceitarChPreClienteNaoCadastrado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitarClienteSemCpfOuCnpj) Then
                cmd.Parameters("@Ic_AceitarClienteSemCpfOuCnpj").Value = .IcAceitarClienteSemCpfOuCnpj
            Else
                cmd.Parameters("@Ic_AceitarClienteSemCpfOuCnpj").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitarEstoqueNegativoNoFechamentoFiscal) Then
                cmd.Parameters("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal").Value = .IcAceitarEstoqueNegativoNoFechamentoFiscal
            Else
                cmd.Parameters("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAutoConciliarLancamentoCaixaGeralNaInclusao) Then
                cmd.Parameters("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao").Value = .IcAutoConciliarLancamentoCaixaGeralNaInclusao
            Else
                cmd.Parameters("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAvisarQuandoBaixarAbastAntesAberCaixa) Then
                cmd.Parameters("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa").Value = .IcAvisarQuandoBaixarAbastAntesAberCaixa
            Else
                cmd.Parameters("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPerguntarEmitirReducaoZNoFechamentoCaixa) Then
                cmd.Parameters("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa").Value = .IcPerguntarEmitirReducaoZNoFechamentoCaixa
            Else
                cmd.Parameters("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa").Value = System.Convert.DBNull
            End If
            ' A mode number of 0 is written as 0 here, unlike the codes checked with <> Nothing,
            ' where 0 becomes NULL.
            If Not IsDBNull(.NoModoSangriaEmAcertoAbastecimento) Then
                cmd.Parameters("@No_ModoSangriaEmAcertoAbastecimento").Value = .NoModoSangriaEmAcertoAbastecimento
            Else
                cmd.Parameters("@No_ModoSangriaEmAcertoAbastecimento").Value = System.Convert.DBNull
            End If
            ' NoModoEmissaoAutomaticaAbastecimentoPendente and NoRegraEmissaoVendaCaixa sit among
            ' the Ic_ flags, but their position has no effect. Each parameter is looked up by
            ' name, so the blocks can be reordered without changing the command.
            If Not IsDBNull(.NoModoEmissaoAutomaticaAbastecimentoPendente) Then
                cmd.Parameters("@No_ModoEmissaoAutomaticaAbastecimentoPendente").Value = .NoModoEmissaoAutomaticaAbastecimentoPendente
            Else
                cmd.Parameters("@No_ModoEmissaoAutomaticaAbastecimentoPendente").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixarAbastecimentosPafEcf) Then
                cmd.Parameters("@Ic_BaixarAbastecimentosPafEcf").Value = .IcBaixarAbastecimentosPafEcf
            Else
                cmd.Parameters("@Ic_BaixarAbastecimentosPafEcf").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBloquearVendaQuandoEstoqueForNegativo) Then
                cmd.Parameters("@Ic_BloquearVendaQuandoEstoqueForNegativo").Value = .IcBloquearVendaQuandoEstoqueForNegativo
            Else
                cmd.Parameters("@Ic_BloquearVendaQuandoEstoqueForNegativo").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBucarClienteQuandoInformarPlaca) Then
                cmd.Parameters("@Ic_BucarClienteQuandoInformarPlaca").Value = .IcBucarClienteQuandoInformarPlaca
            Else
                cmd.Parameters("@Ic_BucarClienteQuandoInformarPlaca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcConcederBrindeSomente1VezParaVeiculoNoDia) Then
                cmd.Parameters("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia").Value = .IcConcederBrindeSomente1VezParaVeiculoNoDia
            Else
                cmd.Parameters("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcConfirmarAntesEmitirSegundaViaCupom) Then
                cmd.Parameters("@Ic_ConfirmarAntesEmitirSegundaViaCupom").Value = .IcConfirmarAntesEmitirSegundaViaCupom
            Else
                cmd.Parameters("@Ic_ConfirmarAntesEmitirSegundaViaCupom").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcConfirmarDiferencaGtEcfEmCupons) Then
                cmd.Parameters("@Ic_ConfirmarDiferencaGtEcfEmCupons").Value = .IcConfirmarDiferencaGtEcfEmCupons
            Else
                cmd.Parameters("@Ic_ConfirmarDiferencaGtEcfEmCupons").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcControlarAtivoPassivoEmContaGerencial) Then
                cmd.Parameters("@Ic_ControlarAtivoPassivoEmContaGerencial").Value = .IcControlarAtivoPassivoEmContaGerencial
            Else
                cmd.Parameters("@Ic_ControlarAtivoPassivoEmContaGerencial").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcDetalharRecebimentosFechamentoCaixa) Then
                cmd.Parameters("@Ic_DetalharRecebimentosFechamentoCaixa").Value = .IcDetalharRecebimentosFechamentoCaixa
            Else
                cmd.Parameters("@Ic_DetalharRecebimentosFechamentoCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcEmitirNotaFiscalComValorLiquido) Then
                cmd.Parameters("@Ic_EmitirNotaFiscalComValorLiquido").Value = .IcEmitirNotaFiscalComValorLiquido
            Else
                cmd.Parameters("@Ic_EmitirNotaFiscalComValorLiquido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcEmpresaPagaComissao) Then
                cmd.Parameters("@Ic_EmpresaPagaComissao").Value = .IcEmpresaPagaComissao
            Else
                cmd.Parameters("@Ic_EmpresaPagaComissao").Value = System.Convert.DBNull
            End If
            ' IcExigidoPAFECF, IcVerificarCheckSumNoFechamento and NoChecksumPAF are written as
            ' separate parameters. Nothing here requires a checksum value to be present when
            ' either flag is on.
            If Not IsDBNull(.IcExigidoPAFECF) Then
                cmd.Parameters("@Ic_ExigidoPAFECF").Value = .IcExigidoPAFECF
            Else
                cmd.Parameters("@Ic_ExigidoPAFECF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoRegraEmissaoVendaCaixa) Then
                cmd.Parameters("@No_RegraEmissaoVendaCaixa").Value = .NoRegraEmissaoVendaCaixa
            Else
                cmd.Parameters("@No_RegraEmissaoVendaCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirDigitacaoContasAPagarNotaEntrada) Then
                cmd.Parameters("@Ic_ExigirDigitacaoContasAPagarNotaEntrada").Value = .IcExigirDigitacaoContasAPagarNotaEntrada
            Else
                cmd.Parameters("@Ic_ExigirDigitacaoContasAPagarNotaEntrada").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirDigitacaoContrapartidaDespesa) Then
                cmd.Parameters("@Ic_ExigirDigitacaoContrapartidaDespesa").Value = .IcExigirDigitacaoContrapartidaDespesa
            Else
                cmd.Parameters("@Ic_ExigirDigitacaoContrapartidaDespesa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirHodometroNaVenda) Then
                cmd.Parameters("@Ic_ExigirHodometroNaVenda").Value = .IcExigirHodometroNaVenda
            Else
                cmd.Parameters("@Ic_ExigirHodometroNaVenda").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirInclusaoDeDespesaCompraConsumo) Then
                cmd.Parameters("@Ic_ExigirInclusaoDeDespesaCompraConsumo").Value = .IcExigirInclusaoDeDespesaCompraConsumo
            Else
                cmd.Parameters("@Ic_ExigirInclusaoDeDespesaCompraConsumo").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExportaNotaConsumoPisCofins) Then
                cmd.Parameters("@Ic_ExportaNotaConsumoPisCofins").Value = .IcExportaNotaConsumoPisCofins
            Else
                cmd.Parameters("@Ic_ExportaNotaConsumoPisCofins").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                cmd.Parameters("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped").Value = .IcExportarItemNfeModelo55DeFaturamentoParaSped
            Else
                cmd.Parameters("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcFazerSangriaDeDinheiroPorLancamento) Then
                cmd.Parameters("@Ic_FazerSangriaDeDinheiroPorLancamento").Value = .IcFazerSangriaDeDinheiroPorLancamento
            Else
                cmd.Parameters("@Ic_FazerSangriaDeDinheiroPorLancamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcFecharCaixaAposReducaoZ) Then
                cmd.Parameters("@Ic_FecharCaixaAposReducaoZ").Value = .IcFecharCaixaAposReducaoZ
            Else
                cmd.Parameters("@Ic_FecharCaixaAposReducaoZ").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcForcarEanProdutoQuandoCadastrado) Then
                cmd.Parameters("@Ic_ForcarEanProdutoQuandoCadastrado").Value = .IcForcarEanProdutoQuandoCadastrado
            Else
                cmd.Parameters("@Ic_ForcarEanProdutoQuandoCadastrado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcImprimirCFComPrecoLiquido) Then
                cmd.Parameters("@Ic_ImprimirCFComPrecoLiquido").Value = .IcImprimirCFComPrecoLiquido
            Else
                cmd.Parameters("@Ic_ImprimirCFComPrecoLiquido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcIncluirSTNoRegistro54DoSintegra) Then
                cmd.Parameters("@Ic_IncluirSTNoRegistro54DoSintegra").Value = .IcIncluirSTNoRegistro54DoSintegra
            Else
                cmd.Parameters("@Ic_IncluirSTNoRegistro54DoSintegra").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcLancarInadiplenciaPerdidaNoFechamentoDiario) Then
                cmd.Parameters("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario").Value = .IcLancarInadiplenciaPerdidaNoFechamentoDiario
            Else
                cmd.Parameters("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcMostrarAbastecimentoPendenteMaisRecentePrimeiro) Then
                cmd.Parameters("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro").Value = .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro
            Else
                cmd.Parameters("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcMostrarOpcaoLiberacaoBicoNoPDV) Then
                cmd.Parameters("@Ic_MostrarOpcaoLiberacaoBicoNoPDV").Value = .IcMostrarOpcaoLiberacaoBicoNoPDV
            Else
                cmd.Parameters("@Ic_MostrarOpcaoLiberacaoBicoNoPDV").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcMostrarVencimentoImpressaoCF) Then
                cmd.Parameters("@Ic_MostrarVencimentoImpressaoCF").Value = .IcMostrarVencimentoImpressaoCF
            Else
                cmd.Parameters("@Ic_MostrarVencimentoImpressaoCF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcObrigatorioAssumirTodosBicosNaTrocaDeTurno) Then
                cmd.Parameters("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno").Value = .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno
            Else
                cmd.Parameters("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoAjustarRecebimentoPorValor) Then
                cmd.Parameters("@Ic_PermitidoAjustarRecebimentoPorValor").Value = .IcPermitidoAjustarRecebimentoPorValor
            Else
                cmd.Parameters("@Ic_PermitidoAjustarRecebimentoPorValor").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirAjusteEstoquePorInventario) Then
                cmd.Parameters("@Ic_PermitirAjusteEstoquePorInventario").Value = .IcPermitirAjusteEstoquePorInventario
            Else
                cmd.Parameters("@Ic_PermitirAjusteEstoquePorInventario").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirDataFuturaCaixaGeral) Then
                cmd.Parameters("@Ic_PermitirDataFuturaCaixaGeral").Value = .IcPermitirDataFuturaCaixaGeral
            Else
                cmd.Parameters("@Ic_PermitirDataFuturaCaixaGeral").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirDescontoCF) Then
                cmd.Parameters("@Ic_PermitirDescontoCF").Value = .IcPermitirDescontoCF
            Else
                cmd.Parameters("@Ic_PermitirDescontoCF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirDescontoItemCF) Then
                cmd.Parameters("@Ic_PermitirDescontoItemCF").Value = .IcPermitirDescontoItemCF
            Else
                cmd.Parameters("@Ic_PermitirDescontoItemCF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirGerarSintegraSemFechamentoDiario) Then
                cmd.Parameters("@Ic_PermitirGerarSintegraSemFechamentoDiario").Value = .IcPermitirGerarSintegraSemFechamentoDiario
            Else
                cmd.Parameters("@Ic_PermitirGerarSintegraSemFechamentoDiario").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirLancamentoContaAPagarSemContrapartida) Then
                cmd.Parameters("@Ic_PermitirLancamentoContaAPagarSemContrapartida").Value = .IcPermitirLancamentoContaAPagarSemContrapartida
            Else
                cmd.Parameters("@Ic_PermitirLancamentoContaAPagarSemContrapartida").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirLancamentoManualCaixaGeral) Then
                cmd.Parameters("@Ic_PermitirLancamentoManualCaixaGeral").Value = .IcPermitirLancamentoManualCaixaGeral
            Else
                cmd.Parameters("@Ic_PermitirLancamentoManualCaixaGeral").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirLancamentoManualContaBanco) Then
                cmd.Parameters("@Ic_PermitirLancamentoManualContaBanco").Value = .IcPermitirLancamentoManualContaBanco
            Else
                cmd.Parameters("@Ic_PermitirLancamentoManualContaBanco").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirSelecionarMuitosAbastecimentoNaBaixa) Then
                cmd.Parameters("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa").Value = .IcPermitirSelecionarMuitosAbastecimentoNaBaixa
            Else
                cmd.Parameters("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirTransferenciaAbastecimento) Then
                cmd.Parameters("@Ic_PermitirTransferenciaAbastecimento").Value = .IcPermitirTransferenciaAbastecimento
            Else
                cmd.Parameters("@Ic_PermitirTransferenciaAbastecimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPorPadraoSelecionarEmissaoAutomaticaDeCupom) Then
                cmd.Parameters("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom").Value = .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom
            Else
                cmd.Parameters("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom").Value = System.Convert.DBNull
            End If
            ' IcSincronizado is copied from the object like the other settings. Whatever value the
            ' caller loaded or set is written back, and this method does not change it itself.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizaCartaoIdentificarCliente) Then
                cmd.Parameters("@Ic_UtilizaCartaoIdentificarCliente").Value = .IcUtilizaCartaoIdentificarCliente
            Else
                cmd.Parameters("@Ic_UtilizaCartaoIdentificarCliente").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizaColetaDeSangria) Then
                cmd.Parameters("@Ic_UtilizaColetaDeSangria").Value = .IcUtilizaColetaDeSangria
            Else
                cmd.Parameters("@Ic_UtilizaColetaDeSangria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizaTransferenciaEmbalagem) Then
                cmd.Parameters("@Ic_UtilizaTransferenciaEmbalagem").Value = .IcUtilizaTransferenciaEmbalagem
            Else
                cmd.Parameters("@Ic_UtilizaTransferenciaEmbalagem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcVerificarCheckSumNoFechamento) Then
                cmd.Parameters("@Ic_VerificarCheckSumNoFechamento").Value = .IcVerificarCheckSumNoFechamento
            Else
                cmd.Parameters("@Ic_VerificarCheckSumNoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirConciliacaoSeDiaFechado) Then
                cmd.Parameters("@Ic_PermitirConciliacaoSeDiaFechado").Value = .IcPermitirConciliacaoSeDiaFechado
            Else
                cmd.Parameters("@Ic_PermitirConciliacaoSeDiaFechado").Value = System.Convert.DBNull
            End If
            ' NmMensagemBoleta uses the same IsNot Nothing test as the Ds_ texts, so an empty
            ' message is stored as "" and a missing one as NULL. DsRNTRC further down works
            ' differently: its "" becomes NULL.
            If .NmMensagemBoleta IsNot Nothing Then
                cmd.Parameters("@Nm_MensagemBoleta").Value = .NmMensagemBoleta
            Else
                cmd.Parameters("@Nm_MensagemBoleta").Value = System.Convert.DBNull
            End If
            ' If NoChecksumPAF is a String, IsDBNull lets "" through as an empty value. A value
            ' with a leading zero, such as "0123", stays exactly as given, because no parsing or
            ' padding happens here.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If
            ' The No_ option numbers from @No_ChecksumPAF to @No_UltimoNsuDeNfe all use IsDBNull,
            ' so option 0 and option 5 are both stored as given. NoOpcaoTributacaoReceitaFederal,
            ' tested with <> Nothing, turns 0 into NULL if it is numeric.
            If Not IsDBNull(.NoMetodoApropriacaoCreditoPisCofins) Then
                cmd.Parameters("@No_MetodoApropriacaoCreditoPisCofins").Value = .NoMetodoApropriacaoCreditoPisCofins
            Else
                cmd.Parameters("@No_MetodoApropriacaoCreditoPisCofins").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoModoControleVendaCartao) Then
                cmd.Parameters("@No_ModoControleVendaCartao").Value = .NoModoControleVendaCartao
            Else
                cmd.Parameters("@No_ModoControleVendaCartao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoOpcaoGeracaoMFeMFDNaAberturaDoMes) Then
                cmd.Parameters("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes").Value = .NoOpcaoGeracaoMFeMFDNaAberturaDoMes
            Else
                cmd.Parameters("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoRegimeEscrituracao) Then
                cmd.Parameters("@No_RegimeEscrituracao").Value = .NoRegimeEscrituracao
            Else
                cmd.Parameters("@No_RegimeEscrituracao").Value = System.Convert.DBNull
            End If
            ' NoTipoDescontoPadraoCF is written regardless of whether IcPermitirDescontoCF or
            ' IcPermitirDescontoItemCF is False. These settings are stored side by side, and none
            ' of them depends on another in this method.
            If Not IsDBNull(.NoTipoDescontoPadraoCF) Then
                cmd.Parameters("@No_TipoDescontoPadraoCF").Value = .NoTipoDescontoPadraoCF
            Else
                cmd.Parameters("@No_TipoDescontoPadraoCF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoImpressaoBoleta) Then
                cmd.Parameters("@No_TipoImpressaoBoleta").Value = .NoTipoImpressaoBoleta
            Else
                cmd.Parameters("@No_TipoImpressaoBoleta").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRegistroICMS) Then
                cmd.Parameters("@No_TipoRegistroICMS").Value = .NoTipoRegistroICMS
            Else
                cmd.Parameters("@No_TipoRegistroICMS").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRelatorioAnaliticoDoCaixa) Then
                cmd.Parameters("@No_TipoRelatorioAnaliticoDoCaixa").Value = .NoTipoRelatorioAnaliticoDoCaixa
            Else
                cmd.Parameters("@No_TipoRelatorioAnaliticoDoCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoSpedPisCofins) Then
                cmd.Parameters("@No_TipoSpedPisCofins").Value = .NoTipoSpedPisCofins
            Else
                cmd.Parameters("@No_TipoSpedPisCofins").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTelaInicialDeVendas) Then
                cmd.Parameters("@No_TipoTelaInicialDeVendas").Value = .NoTipoTelaInicialDeVendas
            Else
                cmd.Parameters("@No_TipoTelaInicialDeVendas").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTributacaoFederal) Then
                cmd.Parameters("@No_TipoTributacaoFederal").Value = .NoTipoTributacaoFederal
            Else
                cmd.Parameters("@No_TipoTributacaoFederal").Value = System.Convert.DBNull
            End If
            ' The number in NoUltimoNsuDeNfe is not range-checked here. Whether a large value fits
            ' depends on the property's and the column's numeric types, not on this code.
            If Not IsDBNull(.NoUltimoNsuDeNfe) Then
                cmd.Parameters("@No_UltimoNsuDeNfe").Value = .NoUltimoNsuDeNfe
            Else
                cmd.Parameters("@No_UltimoNsuDeNfe").Value = System.Convert.DBNull
            End If
            ' A quantity of 0 is sent as 0, since IsDBNull(0) is False. Only a property holding
            ' DBNull.Value produces NULL.
            If Not IsDBNull(.QtBloqAutCredito) Then
                cmd.Parameters("@Qt_BloqAutCredito").Value = .QtBloqAutCredito
            Else
                cmd.Parameters("@Qt_BloqAutCredito").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCanCredito) Then
                cmd.Parameters("@Qt_CanCredito").Value = .QtCanCredito
            Else
                cmd.Parameters("@Qt_CanCredito").Value = System.Convert.DBNull
            End If
            ' QtCaracterPesoBalanca, QtCaractersCodigoProdutoBalanca and
            ' QtCaracterValorTotalBalanca are each written as given. Values of 5, 4 and 6 go out
            ' as 5, 4 and 6, with no check on their sum or range.
            If Not IsDBNull(.QtCaracterPesoBalanca) Then
                cmd.Parameters("@Qt_CaracterPesoBalanca").Value = .QtCaracterPesoBalanca
            Else
                cmd.Parameters("@Qt_CaracterPesoBalanca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCaractersCodigoProdutoBalanca) Then
                cmd.Parameters("@Qt_CaractersCodigoProdutoBalanca").Value = .QtCaractersCodigoProdutoBalanca
            Else
                cmd.Parameters("@Qt_CaractersCodigoProdutoBalanca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCaracterValorTotalBalanca) Then
                cmd.Parameters("@Qt_CaracterValorTotalBalanca").Value = .QtCaracterValorTotalBalanca
            Else
                cmd.Parameters("@Qt_CaracterValorTotalBalanca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCarCob1) Then
                cmd.Parameters("@Qt_CarCob1").Value = .QtCarCob1
            Else
                cmd.Parameters("@Qt_CarCob1").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCarCob2) Then
                cmd.Parameters("@Qt_CarCob2").Value = .QtCarCob2
            Else
                cmd.Parameters("@Qt_CarCob2").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtCarCob3) Then
                cmd.Parameters("@Qt_CarCob3").Value = .QtCarCob3
            Else
                cmd.Parameters("@Qt_CarCob3").Value = System.Convert.DBNull
            End If
            ' A day count of 0 is stored as 0, not as NULL. Whatever meaning 0 carries is kept in
            ' the column.
            If Not IsDBNull(.QtDiasAtrasoPermitirLibCredito) Then
                cmd.Parameters("@Qt_DiasAtrasoPermitirLibCredito").Value = .QtDiasAtrasoPermitirLibCredito
            Else
                cmd.Parameters("@Qt_DiasAtrasoPermitirLibCredito").Value = System.Convert.DBNull
            End If
            ' A negative day count such as -1 is not rejected here and reaches the parameter as
            ' -1. Any limit on these counts has to be kept by the caller or by the database.
            If Not IsDBNull(.QtDiasCompensacaoChequeLimiteCredito) Then
                cmd.Parameters("@Qt_DiasCompensacaoChequeLimiteCredito").Value = .QtDiasCompensacaoChequeLimiteCredito
            Else
                cmd.Parameters("@Qt_DiasCompensacaoChequeLimiteCredito").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasConCobIns) Then
                cmd.Parameters("@Qt_DiasConCobIns").Value = .QtDiasConCobIns
            Else
                cmd.Parameters("@Qt_DiasConCobIns").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasPermitidoAbrirCaixaAntigo) Then
                cmd.Parameters("@Qt_DiasPermitidoAbrirCaixaAntigo").Value = .QtDiasPermitidoAbrirCaixaAntigo
            Else
                cmd.Parameters("@Qt_DiasPermitidoAbrirCaixaAntigo").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasPermitirMovimentoAposUltimoFechamento) Then
                cmd.Parameters("@Qt_DiasPermitirMovimentoAposUltimoFechamento").Value = .QtDiasPermitirMovimentoAposUltimoFechamento
            Else
                cmd.Parameters("@Qt_DiasPermitirMovimentoAposUltimoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasSemCobrarJuros) Then
                cmd.Parameters("@Qt_DiasSemCobrarJuros").Value = .QtDiasSemCobrarJuros
            Else
                cmd.Parameters("@Qt_DiasSemCobrarJuros").Value = System.Convert.DBNull
            End If
            ' QtMaximaMostrarAbastecimentosPendentes, QtMaximaTransfEmbalagem and
            ' QtMaximoAbastecimentoPorCupom are stored as given, 0 included. What a maximum of 0
            ' means is left to the code that reads these columns.
            If Not IsDBNull(.QtMaximaMostrarAbastecimentosPendentes) Then
                cmd.Parameters("@Qt_MaximaMostrarAbastecimentosPendentes").Value = .QtMaximaMostrarAbastecimentosPendentes
            Else
                cmd.Parameters("@Qt_MaximaMostrarAbastecimentosPendentes").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtMaximaTransfEmbalagem) Then
                cmd.Parameters("@Qt_MaximaTransfEmbalagem").Value = .QtMaximaTransfEmbalagem
            Else
                cmd.Parameters("@Qt_MaximaTransfEmbalagem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtMaximoAbastecimentoPorCupom) Then
                cmd.Parameters("@Qt_MaximoAbastecimentoPorCupom").Value = .QtMaximoAbastecimentoPorCupom
            Else
                cmd.Parameters("@Qt_MaximoAbastecimentoPorCupom").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtProAdmCobranca) Then
                cmd.Parameters("@Qt_ProAdmCobranca").Value = .QtProAdmCobranca
            Else
                cmd.Parameters("@Qt_ProAdmCobranca").Value = System.Convert.DBNull
            End If
            ' QtSegundosBaixarAbastecimentoSemBaixaAutomatica = 90 goes to its parameter as 90. No
            ' unit conversion or range check takes place in this method.
            If Not IsDBNull(.QtSegundosBaixarAbastecimentoSemBaixaAutomatica) Then
                cmd.Parameters("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica").Value = .QtSegundosBaixarAbastecimentoSemBaixaAutomatica
            Else
                cmd.Parameters("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica").Value = System.Convert.DBNull
            End If
            ' A rate of 0 is written as 0 rather than NULL. Values such as 0.65 pass through
            ' exactly as the property holds them, with no rounding or scaling here.
            If Not IsDBNull(.TxCofins) Then
                cmd.Parameters("@Tx_Cofins").Value = .TxCofins
            Else
                cmd.Parameters("@Tx_Cofins").Value = System.Convert.DBNull
            End If
            ' Rates are sent in whatever scale the property holds: 5 stays 5, and 0.05 stays 0.05.
            ' Nothing here converts between a percentage and a fraction, so the caller must use
            ' the scale the column expects.
            If Not IsDBNull(.TxComissaoPadrao) Then
                cmd.Parameters("@Tx_ComissaoPadrao").Value = .TxComissaoPadrao
            Else
                cmd.Parameters("@Tx_ComissaoPadrao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxIss) Then
                cmd.Parameters("@Tx_Iss").Value = .TxIss
            Else
                cmd.Parameters("@Tx_Iss").Value = System.Convert.DBNull
            End If
            ' The maximum and minimum margins are written independently. A minimum of 10 with a
            ' maximum of 5 is stored exactly like that, since nothing here compares the two.
            If Not IsDBNull(.TxMargemTransferenciaEmbalagemMaxima) Then
                cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMaxima").Value = .TxMargemTransferenciaEmbalagemMaxima
            Else
                cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMaxima").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxMargemTransferenciaEmbalagemMinima) Then
                cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMinima").Value = .TxMargemTransferenciaEmbalagemMinima
            Else
                cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMinima").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxMaxPerdaSobra) Then
                cmd.Parameters("@Tx_MaxPerdaSobra").Value = .TxMaxPerdaSobra
            Else
                cmd.Parameters("@Tx_MaxPerdaSobra").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxMora) Then
                cmd.Parameters("@Tx_Mora").Value = .TxMora
            Else
                cmd.Parameters("@Tx_Mora").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxPis) Then
                cmd.Parameters("@Tx_Pis").Value = .TxPis
            Else
                cmd.Parameters("@Tx_Pis").Value = System.Convert.DBNull
            End If
            ' Monetary values are passed on unchanged under the IsDBNull rule. A value of 0 is
            ' stored as 0.
            If Not IsDBNull(.VlChequeMaior) Then
                cmd.Parameters("@Vl_ChequeMaior").Value = .VlChequeMaior
            Else
                cmd.Parameters("@Vl_ChequeMaior").Value = System.Convert.DBNull
            End If
            ' VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta and VlDespesaBoleta are separate
            ' parameters. Amounts of 50.00 and 2.50 are stored as 50.00 and 2.50, with no check
            ' that one relates to the other.
            If Not IsDBNull(.VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta) Then
                cmd.Parameters("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta").Value = .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta
            Else
                cmd.Parameters("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlDespesaBoleta) Then
                cmd.Parameters("@Vl_DespesaBoleta").Value = .VlDespesaBoleta
            Else
                cmd.Parameters("@Vl_DespesaBoleta").Value = System.Convert.DBNull
            End If
            ' VlPadraoLimiteCreditoCliente is stored as held, with no comparison against
            ' VlChequeMaior or any other amount. A negative value reaches the column as well.
            If Not IsDBNull(.VlPadraoLimiteCreditoCliente) Then
                cmd.Parameters("@Vl_PadraoLimiteCreditoCliente").Value = .VlPadraoLimiteCreditoCliente
            Else
                cmd.Parameters("@Vl_PadraoLimiteCreditoCliente").Value = System.Convert.DBNull
            End If
            ' NoModoMostrarPendenciaNoAcertoAbastecimento sits among the Vl_ amounts but is its
            ' own setting. Like the other No_ modes, it keeps 0 as 0.
            If Not IsDBNull(.NoModoMostrarPendenciaNoAcertoAbastecimento) Then
                cmd.Parameters("@No_ModoMostrarPendenciaNoAcertoAbastecimento").Value = .NoModoMostrarPendenciaNoAcertoAbastecimento
            Else
                cmd.Parameters("@No_ModoMostrarPendenciaNoAcertoAbastecimento").Value = System.Convert.DBNull
            End If
            ' VB's <> operator treats Nothing and an empty string as equal, so a missing RNTRC and
            ' an empty one are both written as NULL. Only a string of at least one character, even
            ' a single space, is stored. This differs from the IsNot Nothing checks on the other
            ' text fields, which store "" as an empty string.
            If .DsRNTRC <> String.Empty Then
                cmd.Parameters("@Ds_RNTRC").Value = .DsRNTRC
            Else
                cmd.Parameters("@Ds_RNTRC").Value = System.Convert.DBNull
            End If
            ' After DsRNTRC the blocks return to the IsDBNull rule. False or 0 for
            ' IcUtilizaFluxoDeCaixa and the flags that follow is stored as such, while an empty
            ' DsRNTRC became NULL.
            If Not IsDBNull(.IcUtilizaFluxoDeCaixa) Then
                cmd.Parameters("@Ic_UtilizaFluxoDeCaixa").Value = .IcUtilizaFluxoDeCaixa
            Else
                cmd.Parameters("@Ic_UtilizaFluxoDeCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcValidarFechamentoCartaoComCaixasNoFechamento) Then
                cmd.Parameters("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento").Value = .IcValidarFechamentoCartaoComCaixasNoFechamento
            Else
                cmd.Parameters("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirAlterarNotaFaturamento) Then
                cmd.Parameters("@Ic_PermitirAlterarNotaFaturamento").Value = .IcPermitirAlterarNotaFaturamento
            Else
                cmd.Parameters("@Ic_PermitirAlterarNotaFaturamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirSomenteCaixaSequencial1) Then
                cmd.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = .IcPermitirSomenteCaixaSequencial1
            Else
                cmd.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExportarNotaDeEntradaSemCredito) Then
                cmd.Parameters("@Ic_ExportarNotaDeEntradaSemCredito").Value = .IcExportarNotaDeEntradaSemCredito
            Else
                cmd.Parameters("@Ic_ExportarNotaDeEntradaSemCredito").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirCupomAcertadoParaClienteBloqueado) Then
                cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = .IcPermitirCupomAcertadoParaClienteBloqueado
            Else
                cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = System.Convert.DBNull
            End If
            ' CdTipoApuracaoPisCofins is a Cd_ code, but it uses IsDBNull rather than <> Nothing,
            ' so a numeric 0 is stored as 0. NoTipoSpedPisCofins and
            ' NoMetodoApropriacaoCreditoPisCofins above follow the same rule and are written
            ' independently of it.
            If Not IsDBNull(.CdTipoApuracaoPisCofins) Then
                cmd.Parameters("@Cd_TipoApuracaoPisCofins").Value = .CdTipoApuracaoPisCofins
            Else
                cmd.Parameters("@Cd_TipoApuracaoPisCofins").Value = System.Convert.DBNull
            End If
            ' An empty certificate serial is stored as "", not NULL, because only Nothing is
            ' mapped to NULL by this check.
            If .DsSerieCertificadoNfe IsNot Nothing Then
                cmd.Parameters("@Ds_SerieCertificadoNfe").Value = .DsSerieCertificadoNfe
            Else
                cmd.Parameters("@Ds_SerieCertificadoNfe").Value = System.Convert.DBNull
            End If
            ' FlControlarLimiteCreditoVendaCheque is written apart from the other Fl_ flags. Its
            ' position changes nothing, because the parameter is found by name.
            ' QtDiasCompensacaoChequeLimiteCredito and VlChequeMaior are sent whatever this flag
            ' holds.
            If Not IsDBNull(.FlControlarLimiteCreditoVendaCheque) Then
                cmd.Parameters("@Fl_ControlarLimiteCreditoVendaCheque").Value = .FlControlarLimiteCreditoVendaCheque
            Else
                cmd.Parameters("@Fl_ControlarLimiteCreditoVendaCheque").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirCupomAcertadoParaClienteBloqueado) Then
                cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = .IcPermitirCupomAcertadoParaClienteBloqueado
            Else
                cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = System.Convert.DBNull
            End If
            ' QtAbastecimentoPorCupomEmEmissaoAutomatica and QtMaximoAbastecimentoPorCupom are
            ' written independently. A value of 10 here with 5 there stores both, since this
            ' method does not check one against the other.
            If Not IsDBNull(.QtAbastecimentoPorCupomEmEmissaoAutomatica) Then
                cmd.Parameters("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica").Value = .QtAbastecimentoPorCupomEmEmissaoAutomatica
            Else
                cmd.Parameters("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica").Value = System.Convert.DBNull
            End If
            ' Adding a setting needs three matching pieces: a property on EmpresaUsuariaBO, a
            ' parameter with the same name in the command from _consultarComandoAtualizar, and its
            ' use in that command's SQL. A block added here without the parameter stops the method
            ' before the update runs.
            If Not IsDBNull(.NoModoAjusteKardexComLmc) Then
                cmd.Parameters("@No_ModoAjusteKardexComLmc").Value = .NoModoAjusteKardexComLmc
            Else
                cmd.Parameters("@No_ModoAjusteKardexComLmc").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirIncluirChequeTrocoNoTroco) Then
                cmd.Parameters("@Ic_PermitirIncluirChequeTrocoNoTroco").Value = .IcPermitirIncluirChequeTrocoNoTroco
            Else
                cmd.Parameters("@Ic_PermitirIncluirChequeTrocoNoTroco").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirDataAbastecimentoIgualDataDoCaixa) Then
                cmd.Parameters("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa").Value = .IcExigirDataAbastecimentoIgualDataDoCaixa
            Else
                cmd.Parameters("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcUsarDataAberturaCaixaNoLancamentoCaixaGeral) Then
                cmd.Parameters("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral").Value = .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral
            Else
                cmd.Parameters("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoModoCalcularAcumuloVeiculo) Then
                cmd.Parameters("@No_ModoCalcularAcumuloVeiculo").Value = .NoModoCalcularAcumuloVeiculo
            Else
                cmd.Parameters("@No_ModoCalcularAcumuloVeiculo").Value = System.Convert.DBNull
            End If
        End With

        ' Execution starts only after every parameter has been assigned. An unknown parameter name
        ' or a Nothing business object therefore fails before the database is reached. The row
        ' count returned by ExecuteNonQuery is not examined, so an update that matches no row ends
        ' without an error.
        Try
            ' Nothing here sets cmd.Transaction or CommandTimeout, so the update runs with
            ' whatever _consultarComandoAtualizar and the connection gave the command. If that
            ' command takes part in a transaction, committing or rolling back is left to the
            ' caller.
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            ' A SQL Server error is rethrown as ExecuteSqlException, whose message is built from
            ' both the command and the SqlException. The SqlException stays reachable as
            ' InnerException for callers that need its Number or Errors collection.
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            ' Catch clauses are tried in order, so a SqlException never reaches this one. Other
            ' exceptions, such as InvalidOperationException when the connection is not open, are
            ' not wrapped and leave here with their own type. A caller that catches only
            ' ExecuteSqlException will not handle them.
            Throw ex
        End Try
    End Sub
End Class
