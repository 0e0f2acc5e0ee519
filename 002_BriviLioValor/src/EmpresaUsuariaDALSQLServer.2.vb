' Inserts one EmpresaUsuariaBO by copying each of its members into a same-named parameter of the
' insert command that _consultarComandoIncluir builds for BDados.Conexao, then running that
' command once. The steps run in a fixed order: get the command, assign every parameter, then
' execute. Execution has to come last because the command sends only the values its parameters
' hold at that moment. Each member becomes either its own value or DBNull through a test chosen
' for that member, so members with similar meaning can follow different null rules. Errors that
' SQL Server raises during execution leave as ExecuteSqlException with the SqlException inside,
' and any other exception leaves as the same object.
Partial Public Class EmpresaUsuariaDALSqlServer
    Implements IEmpresaUsuariaDAL

    ''' <summary>
    ''' Fills every insert parameter of the command from the business object and runs the statement
    ''' once. A value counts as unset by a test that depends on its member, and unset values are
    ''' sent as DBNull. Neither argument is reassigned in this method.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO) Implements IEmpresaUsuariaDAL._incluir

        ' The command comes with its parameters already declared. Every name used below has to
        ' exist in that collection, because the lookup is by name and a missing name is an error,
        ' not a new parameter. The order of the assignments does not matter; only the set of names
        ' must match the command.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        ' The outer With gives the closing .ExecuteNonQuery its target. Because cmd is also named
        ' explicitly throughout the inner block, both the parameter assignments and the execution
        ' act on the single command object created just above, and the values written are exactly
        ' the ones sent.
        With cmd

            ' Inside this inner block a leading dot binds to the business object, so the command
            ' is always written out as cmd. After this block ends, the dot binds to cmd again, and
            ' the .ExecuteNonQuery call below relies on that.
            With EmpresaUsuariaBO

                ' Which value counts as unset differs by member and is kept as written. Reference
                ' values use Is Nothing, integer codes use zero, dates use the default Date,
                ' DsRNTRC uses String.Empty, and the rest use IsDBNull. If a member's type
                ' changes, check which test applies to it.
                If Not .CdAtividadeEconomica Is Nothing Then
                    ' The lookup by name returns the parameter already declared on the command.
                    ' Assigning Value replaces only the value that parameter holds, and the name
                    ' and direction stay as the command declared them. The member is copied as the
                    ' object the BO holds, without conversion or trimming in this method.
                    cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
                Else
                    ' Convert.DBNull is the same object as DBNull.Value, which is what ADO.NET
                    ' parameters use to send SQL NULL. A Value of Nothing does not mean NULL to a
                    ' provider, which is why the Else branches here assign DBNull explicitly. For
                    ' example, a BO whose CdAtividadeEconomica is Nothing sends NULL for that
                    ' column.
                    cmd.Parameters("@Cd_AtividadeEconomica").Value = Convert.DBNull
                End If
                ' IsDBNull is true only when the value is DBNull.Value itself. Nothing, or the
                ' default of a value type, is not DBNull and goes through the first branch
                ' unchanged. For members tested this way, null reaches the database only when the
                ' object holds DBNull.Value.
                If Not IsDBNull(.CdBancoEmissaoBoleta) Then
                    ' Unlike the reference test just above, this code is checked with IsDBNull. A
                    ' member holding DBNull.Value sends NULL. Any other content, including 0, is
                    ' sent as it is, so a 0 here reaches the column as 0, not as NULL.
                    cmd.Parameters("@Cd_BancoEmissaoBoleta").Value = .CdBancoEmissaoBoleta
                Else
                    cmd.Parameters("@Cd_BancoEmissaoBoleta").Value = Convert.DBNull
                End If
                ' The three accounting account codes that start here share the IsDBNull test. Each
                ' is copied as held, and each becomes NULL only when it holds DBNull.Value. None
                ' of them treats 0 as unset, so a BO left at zero for these inserts zeros.
                If Not IsDBNull(.CdContaContAcreFatura) Then
                    cmd.Parameters("@Cd_ContaContAcreFatura").Value = .CdContaContAcreFatura
                Else
                    cmd.Parameters("@Cd_ContaContAcreFatura").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdContaContDesFatura) Then
                    cmd.Parameters("@Cd_ContaContDesFatura").Value = .CdContaContDesFatura
                Else
                    cmd.Parameters("@Cd_ContaContDesFatura").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdContaContJurosRecebidos) Then
                    cmd.Parameters("@Cd_ContaContJurosRecebidos").Value = .CdContaContJurosRecebidos
                Else
                    cmd.Parameters("@Cd_ContaContJurosRecebidos").Value = Convert.DBNull
                End If
                ' CdContaGerencialEstoque is tested with Is Nothing. In Visual Basic that compiles
                ' only when the member has a reference or nullable type, so changing it to a plain
                ' value type would require switching this line to one of the other tests.
                If Not .CdContaGerencialEstoque Is Nothing Then
                    cmd.Parameters("@Cd_ContaGerencialEstoque").Value = .CdContaGerencialEstoque
                Else
                    cmd.Parameters("@Cd_ContaGerencialEstoque").Value = Convert.DBNull
                End If
                ' CdContaGerencialInadiplencia keeps the IsDBNull test, but
                ' CdContaGerencialTaxaVendaComCartao right after it uses the zero rule. Given 0 in
                ' both, this one stores 0 and the next one stores NULL.
                If Not IsDBNull(.CdContaGerencialInadiplencia) Then
                    cmd.Parameters("@Cd_ContaGerencialInadiplencia").Value = .CdContaGerencialInadiplencia
                Else
                    cmd.Parameters("@Cd_ContaGerencialInadiplencia").Value = Convert.DBNull
                End If
                ' Zero is the unset marker for this code. For example, 0 is sent as DBNull and 7
                ' is sent as 7, so a row whose key is 0 can never be referenced from here.
                If .CdContaGerencialTaxaVendaComCartao <> 0 Then
                    ' The code is copied without a range check. A negative code such as -1 is not
                    ' 0, so it is sent as -1, and whether that key is acceptable is left to the
                    ' database when the statement runs.
                    cmd.Parameters("@Cd_ContaGerencialTaxaVendaComCartao").Value = .CdContaGerencialTaxaVendaComCartao
                Else
                    cmd.Parameters("@Cd_ContaGerencialTaxaVendaComCartao").Value = Convert.DBNull
                End If
                ' CdContaPerdaEvaporacao follows the IsDBNull rule like the account codes above.
                ' It becomes NULL only when the BO holds DBNull.Value in it, and every other
                ' content is written unchanged.
                If Not IsDBNull(.CdContaPerdaEvaporacao) Then
                    cmd.Parameters("@Cd_ContaPerdaEvaporacao").Value = .CdContaPerdaEvaporacao
                Else
                    cmd.Parameters("@Cd_ContaPerdaEvaporacao").Value = Convert.DBNull
                End If
                ' Only Nothing becomes null here. An empty string is sent as an empty string and
                ' is stored that way. Compare the DsRNTRC test further down, which treats both the
                ' same.
                If Not .CdCrc Is Nothing Then
                    ' CdCrc is passed as held. Leading or trailing spaces are not trimmed here, so
                    ' " 123 " and "123" would be stored as different texts.
                    cmd.Parameters("@Cd_Crc").Value = .CdCrc
                Else
                    cmd.Parameters("@Cd_Crc").Value = Convert.DBNull
                End If
                ' The same zero rule covers every member below that is tested with <> 0, up to
                ' CdTipoRecebimentoChequeTroco. For each of them, 0 stands for no reference and is
                ' stored as null.
                If .CdFornecedorContador <> 0 Then
                    cmd.Parameters("@Cd_FornecedorContador").Value = .CdFornecedorContador
                Else
                    cmd.Parameters("@Cd_FornecedorContador").Value = Convert.DBNull
                End If
                If .CdFornecedorEscritorioContabilidade <> 0 Then
                    ' CdFornecedorContador and CdFornecedorEscritorioContabilidade are tested
                    ' separately. Either, both or neither can end up NULL in the inserted row, and
                    ' no rule here makes one depend on the other.
                    cmd.Parameters("@Cd_FornecedorEscritorioContabilidade").Value = .CdFornecedorEscritorioContabilidade
                Else
                    cmd.Parameters("@Cd_FornecedorEscritorioContabilidade").Value = Convert.DBNull
                End If
                If .CdGrupoClientePadrao <> 0 Then
                    ' A BO built without setting CdGrupoClientePadrao carries its type's default.
                    ' If that default is 0, the row gets NULL, so an unassigned member and an
                    ' explicit 0 produce the same stored result.
                    cmd.Parameters("@Cd_GrupoClientePadrao").Value = .CdGrupoClientePadrao
                Else
                    cmd.Parameters("@Cd_GrupoClientePadrao").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> 0 Then
                    ' CdPessoaUsuaria follows the same zero rule. For example, 0 sends NULL to
                    ' @Cd_PessoaUsuaria and 25 sends 25. Whether a NULL is allowed in that column
                    ' is decided only when the statement runs.
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' A tax option of 0 is taken as not chosen and stored as null. If 0 ever becomes a
                ' real option value, this test has to change, or that option will never be saved.
                If .NoOpcaoTributacaoReceitaFederal <> 0 Then
                    cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = .NoOpcaoTributacaoReceitaFederal
                Else
                    cmd.Parameters("@No_OpcaoTributacaoReceitaFederal").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdTipoContaAReceberFaturamentoCartaFrete) Then
                    ' The three receivable-type codes starting here go back to the IsDBNull test.
                    ' Unlike the <> 0 codes around them, a 0 in any of them is written as 0, and
                    ' only DBNull.Value becomes NULL.
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoCartaFrete").Value = .CdTipoContaAReceberFaturamentoCartaFrete
                Else
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoCartaFrete").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdTipoContaAReceberFaturamentoVale) Then
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVale").Value = .CdTipoContaAReceberFaturamentoVale
                Else
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVale").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdTipoContaAReceberFaturamentoVendaCartao) Then
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVendaCartao").Value = .CdTipoContaAReceberFaturamentoVendaCartao
                Else
                    cmd.Parameters("@Cd_TipoContaAReceberFaturamentoVendaCartao").Value = Convert.DBNull
                End If
                If .CdTipoLanCCBancariaDeposito <> 0 Then
                    ' CdTipoLanCCBancariaDeposito, CdTipoNfFaturamento and
                    ' CdTipoRecebimentoChequeTroco use the zero rule. Switching any of them to
                    ' IsDBNull would start storing 0 instead of NULL whenever the BO leaves them
                    ' at zero.
                    cmd.Parameters("@Cd_TipoLanCCBancariaDeposito").Value = .CdTipoLanCCBancariaDeposito
                Else
                    cmd.Parameters("@Cd_TipoLanCCBancariaDeposito").Value = Convert.DBNull
                End If
                If .CdTipoNfFaturamento <> 0 Then
                    ' For example, CdTipoNfFaturamento = 3 sends 3 and CdTipoNfFaturamento = 0
                    ' sends NULL. A BO cannot ask this method to store the code 0 itself.
                    cmd.Parameters("@Cd_TipoNfFaturamento").Value = .CdTipoNfFaturamento
                Else
                    cmd.Parameters("@Cd_TipoNfFaturamento").Value = Convert.DBNull
                End If
                If .CdTipoRecebimentoChequeTroco <> 0 Then
                    cmd.Parameters("@Cd_TipoRecebimentoChequeTroco").Value = .CdTipoRecebimentoChequeTroco
                Else
                    cmd.Parameters("@Cd_TipoRecebimentoChequeTroco").Value = Convert.DBNull
                End If
                ' As with the other Is Nothing tests, a message set to "" is stored as an empty
                ' text rather than as null, so readers of this column see two different "no
                ' message" states.
                If Not .DsMensagemFatura Is Nothing Then
                    cmd.Parameters("@Ds_MensagemFatura").Value = .DsMensagemFatura
                Else
                    cmd.Parameters("@Ds_MensagemFatura").Value = Convert.DBNull
                End If
                If Not .DsMensagemPDV Is Nothing Then
                    ' Texts are passed without trimming or length checks in this method. Whether
                    ' an over-long value is cut or rejected depends on the declared size of the
                    ' parameter and on the column, not on anything done here.
                    cmd.Parameters("@Ds_MensagemPDV").Value = .DsMensagemPDV
                Else
                    cmd.Parameters("@Ds_MensagemPDV").Value = Convert.DBNull
                End If
                If Not .DsObservacaoChequeEmitido Is Nothing Then
                    cmd.Parameters("@Ds_ObservacaoChequeEmitido").Value = .DsObservacaoChequeEmitido
                Else
                    cmd.Parameters("@Ds_ObservacaoChequeEmitido").Value = Convert.DBNull
                End If
                If Not .DsPerfilSped Is Nothing Then
                    ' DsPerfilSped is stored as the string the BO holds. No check against a fixed
                    ' set of values happens here, so any text, including "", is accepted by this
                    ' method.
                    cmd.Parameters("@Ds_PerfilSped").Value = .DsPerfilSped
                Else
                    cmd.Parameters("@Ds_PerfilSped").Value = Convert.DBNull
                End If
                If Not .DsReceitaPadraoCofinsM605 Is Nothing Then
                    ' DsReceitaPadraoCofinsM605 and the DsReceitaPadraoPisM205 member after it are
                    ' written independently. Setting one and leaving the other Nothing inserts a
                    ' text in one column and NULL in the other.
                    cmd.Parameters("@Ds_ReceitaPadraoCofinsM605").Value = .DsReceitaPadraoCofinsM605
                Else
                    cmd.Parameters("@Ds_ReceitaPadraoCofinsM605").Value = Convert.DBNull
                End If
                If Not .DsReceitaPadraoPisM205 Is Nothing Then
                    cmd.Parameters("@Ds_ReceitaPadraoPisM205").Value = .DsReceitaPadraoPisM205
                Else
                    cmd.Parameters("@Ds_ReceitaPadraoPisM205").Value = Convert.DBNull
                End If
                If Not .DsTextoFinalCF Is Nothing Then
                    ' DsTextoFinalCF and DsTituloColunaResumoRecebimentosCaixa follow the Is
                    ' Nothing rule. Only a missing string gives NULL, and an empty string is kept
                    ' as an empty text.
                    cmd.Parameters("@Ds_TextoFinalCF").Value = .DsTextoFinalCF
                Else
                    cmd.Parameters("@Ds_TextoFinalCF").Value = Convert.DBNull
                End If
                If Not .DsTituloColunaResumoRecebimentosCaixa Is Nothing Then
                    cmd.Parameters("@Ds_TituloColunaResumoRecebimentosCaixa").Value = .DsTituloColunaResumoRecebimentosCaixa
                Else
                    cmd.Parameters("@Ds_TituloColunaResumoRecebimentosCaixa").Value = Convert.DBNull
                End If
                ' #12:00:00 AM# has no date part, so in Visual Basic it equals the default Date:
                ' midnight on 1 January of year 1. An unassigned Date is therefore sent as null. A
                ' real date at midnight still passes the test, because its date part differs. A
                ' SQL Server datetime column cannot hold year 1, so this test keeps the default
                ' away from such a column.
                If .DtInicialContEstoque <> #12:00:00 AM# Then
                    cmd.Parameters("@Dt_InicialContEstoque").Value = .DtInicialContEstoque
                Else
                    cmd.Parameters("@Dt_InicialContEstoque").Value = Convert.DBNull
                End If
                ' The same default-Date test applies to each date member down to
                ' DtUltimoVerificacaoAbastecimentoRemanescente.
                If .DtInicioControleAtivoPassivoEmContaGerencial <> #12:00:00 AM# Then
                    ' DtInicioControleAtivoPassivoEmContaGerencial is written without regard to
                    ' the IcControlarAtivoPassivoEmContaGerencial flag further down. A date can be
                    ' stored while that flag is off, and the flag can be on with a NULL date.
                    cmd.Parameters("@Dt_InicioControleAtivoPassivoEmContaGerencial").Value = .DtInicioControleAtivoPassivoEmContaGerencial
                Else
                    cmd.Parameters("@Dt_InicioControleAtivoPassivoEmContaGerencial").Value = Convert.DBNull
                End If
                If .DtUltimaRotinaDiaria <> #12:00:00 AM# Then
                    ' The test rejects only the exact default value and does not remove the time
                    ' of day. A DtUltimaRotinaDiaria carrying a time is sent with that time
                    ' included.
                    cmd.Parameters("@Dt_UltimaRotinaDiaria").Value = .DtUltimaRotinaDiaria
                Else
                    cmd.Parameters("@Dt_UltimaRotinaDiaria").Value = Convert.DBNull
                End If
                If .DtUltimoFechamento <> #12:00:00 AM# Then
                    ' DtUltimoFechamento and DtUltimoFechamentoFiscal are tested separately, and
                    ' no ordering between them is checked. Either may be later than the other in
                    ' the inserted row.
                    cmd.Parameters("@Dt_UltimoFechamento").Value = .DtUltimoFechamento
                Else
                    cmd.Parameters("@Dt_UltimoFechamento").Value = Convert.DBNull
                End If
                If .DtUltimoFechamentoFiscal <> #12:00:00 AM# Then
                    cmd.Parameters("@Dt_UltimoFechamentoFiscal").Value = .DtUltimoFechamentoFiscal
                Else
                    cmd.Parameters("@Dt_UltimoFechamentoFiscal").Value = Convert.DBNull
                End If
                If .DtUltimoVerificacaoAbastecimentoRemanescente <> #12:00:00 AM# Then
                    ' DtUltimoVerificacaoAbastecimentoRemanescente is the last member under the
                    ' default-Date rule. Any date member added later needs the same test if its
                    ' default must not reach the column.
                    cmd.Parameters("@Dt_UltimoVerificacaoAbastecimentoRemanescente").Value = .DtUltimoVerificacaoAbastecimentoRemanescente
                Else
                    cmd.Parameters("@Dt_UltimoVerificacaoAbastecimentoRemanescente").Value = Convert.DBNull
                End If
                ' Flags from here on use IsDBNull. If a member is a Boolean, False is not DBNull,
                ' so it is stored as False and not as null.
                If Not IsDBNull(.FlBloqAutCredito) Then
                    cmd.Parameters("@Fl_BloqAutCredito").Value = .FlBloqAutCredito
                Else
                    cmd.Parameters("@Fl_BloqAutCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlCanCredito) Then
                    ' FlBloqAutCredito and FlCanCredito share their suffixes with QtBloqAutCredito
                    ' and QtCanCredito further down, but this method writes each flag and each
                    ' count on its own. A flag with a NULL count, or the reverse, is inserted as
                    ' given.
                    cmd.Parameters("@Fl_CanCredito").Value = .FlCanCredito
                Else
                    cmd.Parameters("@Fl_CanCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlCarCob1) Then
                    ' FlCarCob1 to FlCarCob3 match QtCarCob1 to QtCarCob3 further down by suffix
                    ' only. The three flags and three quantities are assigned independently, so no
                    ' pairing is enforced when the row is inserted.
                    cmd.Parameters("@Fl_CarCob1").Value = .FlCarCob1
                Else
                    cmd.Parameters("@Fl_CarCob1").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlCarCob2) Then
                    cmd.Parameters("@Fl_CarCob2").Value = .FlCarCob2
                Else
                    cmd.Parameters("@Fl_CarCob2").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlCarCob3) Then
                    cmd.Parameters("@Fl_CarCob3").Value = .FlCarCob3
                Else
                    cmd.Parameters("@Fl_CarCob3").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlEmitirNfServicosDeCupom) Then
                    ' Each flag assignment is independent of the others. No combination of
                    ' settings is rejected here, so any mix the BO holds is inserted exactly as
                    ' given.
                    cmd.Parameters("@Fl_EmitirNfServicosDeCupom").Value = .FlEmitirNfServicosDeCupom
                Else
                    cmd.Parameters("@Fl_EmitirNfServicosDeCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlImpNfFechamento) Then
                    cmd.Parameters("@Fl_ImpNfFechamento").Value = .FlImpNfFechamento
                Else
                    cmd.Parameters("@Fl_ImpNfFechamento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlProAdmCobranca) Then
                    cmd.Parameters("@Fl_ProAdmCobranca").Value = .FlProAdmCobranca
                Else
                    cmd.Parameters("@Fl_ProAdmCobranca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlSempreConsultarCheque) Then
                    cmd.Parameters("@Fl_SempreConsultarCheque").Value = .FlSempreConsultarCheque
                Else
                    cmd.Parameters("@Fl_SempreConsultarCheque").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAceitarChClienteCreditoADefinir) Then
                    ' IcAceitarChClienteCreditoADefinir, IcAceitarChClienteNaoAutorizado and
                    ' IcAceitarChPreClienteNaoCadastrado go to three separate columns. Assigning
                    ' one never changes the parameters of the others.
                    cmd.Parameters("@Ic_AceitarChClienteCreditoADefinir").Value = .IcAceitarChClienteCreditoADefinir
                Else
                    cmd.Parameters("@Ic_AceitarChClienteCreditoADefinir").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAceitarChClienteNaoAutorizado) Then
                    cmd.Parameters("@Ic_AceitarChClienteNaoAutorizado").Value = .IcAceitarChClienteNaoAutorizado
                Else
                    cmd.Parameters("@Ic_AceitarChClienteNaoAutorizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAceitarChPreClienteNaoCadastrado) Then
                    cmd.Parameters("@Ic_AceitarChPreClienteNaoCadastrado").Value = .IcAceitarChPreClienteNaoCadastrado
                Else
                    cmd.Parameters("@Ic_AceitarChPreClienteNaoCadastrado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAceitarClienteSemCpfOuCnpj) Then
                    cmd.Parameters("@Ic_AceitarClienteSemCpfOuCnpj").Value = .IcAceitarClienteSemCpfOuCnpj
                Else
                    cmd.Parameters("@Ic_AceitarClienteSemCpfOuCnpj").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAceitarEstoqueNegativoNoFechamentoFiscal) Then
                    ' The parameter is found by its name string alone. Renaming the BO member does
                    ' not affect this string, but renaming the parameter on the command means this
                    ' string must change too, or the lookup fails before execution.
                    cmd.Parameters("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal").Value = .IcAceitarEstoqueNegativoNoFechamentoFiscal
                Else
                    cmd.Parameters("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAutoConciliarLancamentoCaixaGeralNaInclusao) Then
                    cmd.Parameters("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao").Value = .IcAutoConciliarLancamentoCaixaGeralNaInclusao
                Else
                    cmd.Parameters("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcAvisarQuandoBaixarAbastAntesAberCaixa) Then
                    cmd.Parameters("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa").Value = .IcAvisarQuandoBaixarAbastAntesAberCaixa
                Else
                    cmd.Parameters("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPerguntarEmitirReducaoZNoFechamentoCaixa) Then
                    cmd.Parameters("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa").Value = .IcPerguntarEmitirReducaoZNoFechamentoCaixa
                Else
                    cmd.Parameters("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoSangriaEmAcertoAbastecimento) Then
                    ' Mode members such as NoModoSangriaEmAcertoAbastecimento use IsDBNull, so a
                    ' mode of 0 is stored as 0. NoOpcaoTributacaoReceitaFederal turns 0 into NULL,
                    ' so the same number gives two different stored results depending on the
                    ' member.
                    cmd.Parameters("@No_ModoSangriaEmAcertoAbastecimento").Value = .NoModoSangriaEmAcertoAbastecimento
                Else
                    cmd.Parameters("@No_ModoSangriaEmAcertoAbastecimento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoEmissaoAutomaticaAbastecimentoPendente) Then
                    cmd.Parameters("@No_ModoEmissaoAutomaticaAbastecimentoPendente").Value = .NoModoEmissaoAutomaticaAbastecimentoPendente
                Else
                    cmd.Parameters("@No_ModoEmissaoAutomaticaAbastecimentoPendente").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcBaixarAbastecimentosPafEcf) Then
                    ' IcBaixarAbastecimentosPafEcf is written like the other Ic flags. Its place
                    ' among the assignments does not affect the row, because only the final value
                    ' of each parameter is sent.
                    cmd.Parameters("@Ic_BaixarAbastecimentosPafEcf").Value = .IcBaixarAbastecimentosPafEcf
                Else
                    cmd.Parameters("@Ic_BaixarAbastecimentosPafEcf").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcBloquearVendaQuandoEstoqueForNegativo) Then
                    cmd.Parameters("@Ic_BloquearVendaQuandoEstoqueForNegativo").Value = .IcBloquearVendaQuandoEstoqueForNegativo
                Else
                    cmd.Parameters("@Ic_BloquearVendaQuandoEstoqueForNegativo").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcBucarClienteQuandoInformarPlaca) Then
                    cmd.Parameters("@Ic_BucarClienteQuandoInformarPlaca").Value = .IcBucarClienteQuandoInformarPlaca
                Else
                    cmd.Parameters("@Ic_BucarClienteQuandoInformarPlaca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcConcederBrindeSomente1VezParaVeiculoNoDia) Then
                    cmd.Parameters("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia").Value = .IcConcederBrindeSomente1VezParaVeiculoNoDia
                Else
                    cmd.Parameters("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcConfirmarAntesEmitirSegundaViaCupom) Then
                    cmd.Parameters("@Ic_ConfirmarAntesEmitirSegundaViaCupom").Value = .IcConfirmarAntesEmitirSegundaViaCupom
                Else
                    cmd.Parameters("@Ic_ConfirmarAntesEmitirSegundaViaCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcConfirmarDiferencaGtEcfEmCupons) Then
                    cmd.Parameters("@Ic_ConfirmarDiferencaGtEcfEmCupons").Value = .IcConfirmarDiferencaGtEcfEmCupons
                Else
                    cmd.Parameters("@Ic_ConfirmarDiferencaGtEcfEmCupons").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcControlarAtivoPassivoEmContaGerencial) Then
                    ' IcControlarAtivoPassivoEmContaGerencial is stored as held, whether or not
                    ' DtInicioControleAtivoPassivoEmContaGerencial produced NULL earlier. The two
                    ' values reach the row without any cross-check.
                    cmd.Parameters("@Ic_ControlarAtivoPassivoEmContaGerencial").Value = .IcControlarAtivoPassivoEmContaGerencial
                Else
                    cmd.Parameters("@Ic_ControlarAtivoPassivoEmContaGerencial").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcDetalharRecebimentosFechamentoCaixa) Then
                    cmd.Parameters("@Ic_DetalharRecebimentosFechamentoCaixa").Value = .IcDetalharRecebimentosFechamentoCaixa
                Else
                    cmd.Parameters("@Ic_DetalharRecebimentosFechamentoCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmitirNotaFiscalComValorLiquido) Then
                    cmd.Parameters("@Ic_EmitirNotaFiscalComValorLiquido").Value = .IcEmitirNotaFiscalComValorLiquido
                Else
                    cmd.Parameters("@Ic_EmitirNotaFiscalComValorLiquido").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmpresaPagaComissao) Then
                    cmd.Parameters("@Ic_EmpresaPagaComissao").Value = .IcEmpresaPagaComissao
                Else
                    cmd.Parameters("@Ic_EmpresaPagaComissao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExigidoPAFECF) Then
                    ' IcExigidoPAFECF is copied even when related members such as NoChecksumPAF
                    ' hold DBNull. This method enforces no dependency between them.
                    cmd.Parameters("@Ic_ExigidoPAFECF").Value = .IcExigidoPAFECF
                Else
                    cmd.Parameters("@Ic_ExigidoPAFECF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoRegraEmissaoVendaCaixa) Then
                    ' NoRegraEmissaoVendaCaixa sits among the Ic flags but is a No member. It uses
                    ' the same IsDBNull test, so its 0 is stored as 0.
                    cmd.Parameters("@No_RegraEmissaoVendaCaixa").Value = .NoRegraEmissaoVendaCaixa
                Else
                    cmd.Parameters("@No_RegraEmissaoVendaCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExigirDigitacaoContasAPagarNotaEntrada) Then
                    cmd.Parameters("@Ic_ExigirDigitacaoContasAPagarNotaEntrada").Value = .IcExigirDigitacaoContasAPagarNotaEntrada
                Else
                    cmd.Parameters("@Ic_ExigirDigitacaoContasAPagarNotaEntrada").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExigirDigitacaoContrapartidaDespesa) Then
                    cmd.Parameters("@Ic_ExigirDigitacaoContrapartidaDespesa").Value = .IcExigirDigitacaoContrapartidaDespesa
                Else
                    cmd.Parameters("@Ic_ExigirDigitacaoContrapartidaDespesa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExigirHodometroNaVenda) Then
                    cmd.Parameters("@Ic_ExigirHodometroNaVenda").Value = .IcExigirHodometroNaVenda
                Else
                    cmd.Parameters("@Ic_ExigirHodometroNaVenda").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExigirInclusaoDeDespesaCompraConsumo) Then
                    cmd.Parameters("@Ic_ExigirInclusaoDeDespesaCompraConsumo").Value = .IcExigirInclusaoDeDespesaCompraConsumo
                Else
                    cmd.Parameters("@Ic_ExigirInclusaoDeDespesaCompraConsumo").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExportaNotaConsumoPisCofins) Then
                    cmd.Parameters("@Ic_ExportaNotaConsumoPisCofins").Value = .IcExportaNotaConsumoPisCofins
                Else
                    cmd.Parameters("@Ic_ExportaNotaConsumoPisCofins").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    ' IcExportarItemNfeModelo55DeFaturamentoParaSped is stored independently of
                    ' DsPerfilSped and NoTipoSpedPisCofins. Nothing here requires a profile text
                    ' when this flag is set.
                    cmd.Parameters("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped").Value = .IcExportarItemNfeModelo55DeFaturamentoParaSped
                Else
                    cmd.Parameters("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcFazerSangriaDeDinheiroPorLancamento) Then
                    cmd.Parameters("@Ic_FazerSangriaDeDinheiroPorLancamento").Value = .IcFazerSangriaDeDinheiroPorLancamento
                Else
                    cmd.Parameters("@Ic_FazerSangriaDeDinheiroPorLancamento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcFecharCaixaAposReducaoZ) Then
                    cmd.Parameters("@Ic_FecharCaixaAposReducaoZ").Value = .IcFecharCaixaAposReducaoZ
                Else
                    cmd.Parameters("@Ic_FecharCaixaAposReducaoZ").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcForcarEanProdutoQuandoCadastrado) Then
                    cmd.Parameters("@Ic_ForcarEanProdutoQuandoCadastrado").Value = .IcForcarEanProdutoQuandoCadastrado
                Else
                    cmd.Parameters("@Ic_ForcarEanProdutoQuandoCadastrado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcImprimirCFComPrecoLiquido) Then
                    cmd.Parameters("@Ic_ImprimirCFComPrecoLiquido").Value = .IcImprimirCFComPrecoLiquido
                Else
                    cmd.Parameters("@Ic_ImprimirCFComPrecoLiquido").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcIncluirSTNoRegistro54DoSintegra) Then
                    cmd.Parameters("@Ic_IncluirSTNoRegistro54DoSintegra").Value = .IcIncluirSTNoRegistro54DoSintegra
                Else
                    cmd.Parameters("@Ic_IncluirSTNoRegistro54DoSintegra").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcLancarInadiplenciaPerdidaNoFechamentoDiario) Then
                    cmd.Parameters("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario").Value = .IcLancarInadiplenciaPerdidaNoFechamentoDiario
                Else
                    cmd.Parameters("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcMostrarAbastecimentoPendenteMaisRecentePrimeiro) Then
                    ' The display and ordering preferences in this run of flags are only persisted
                    ' here. This method reads none of them back and changes nothing else based on
                    ' them.
                    cmd.Parameters("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro").Value = .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro
                Else
                    cmd.Parameters("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcMostrarOpcaoLiberacaoBicoNoPDV) Then
                    cmd.Parameters("@Ic_MostrarOpcaoLiberacaoBicoNoPDV").Value = .IcMostrarOpcaoLiberacaoBicoNoPDV
                Else
                    cmd.Parameters("@Ic_MostrarOpcaoLiberacaoBicoNoPDV").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcMostrarVencimentoImpressaoCF) Then
                    cmd.Parameters("@Ic_MostrarVencimentoImpressaoCF").Value = .IcMostrarVencimentoImpressaoCF
                Else
                    cmd.Parameters("@Ic_MostrarVencimentoImpressaoCF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcObrigatorioAssumirTodosBicosNaTrocaDeTurno) Then
                    cmd.Parameters("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno").Value = .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno
                Else
                    cmd.Parameters("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitidoAjustarRecebimentoPorValor) Then
                    ' Permission flags from IcPermitidoAjustarRecebimentoPorValor on are each a
                    ' separate column. A BO that grants one permission and denies another is
                    ' inserted without any interaction between them.
                    cmd.Parameters("@Ic_PermitidoAjustarRecebimentoPorValor").Value = .IcPermitidoAjustarRecebimentoPorValor
                Else
                    cmd.Parameters("@Ic_PermitidoAjustarRecebimentoPorValor").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirAjusteEstoquePorInventario) Then
                    cmd.Parameters("@Ic_PermitirAjusteEstoquePorInventario").Value = .IcPermitirAjusteEstoquePorInventario
                Else
                    cmd.Parameters("@Ic_PermitirAjusteEstoquePorInventario").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirDataFuturaCaixaGeral) Then
                    cmd.Parameters("@Ic_PermitirDataFuturaCaixaGeral").Value = .IcPermitirDataFuturaCaixaGeral
                Else
                    cmd.Parameters("@Ic_PermitirDataFuturaCaixaGeral").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirDescontoCF) Then
                    cmd.Parameters("@Ic_PermitirDescontoCF").Value = .IcPermitirDescontoCF
                Else
                    cmd.Parameters("@Ic_PermitirDescontoCF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirDescontoItemCF) Then
                    cmd.Parameters("@Ic_PermitirDescontoItemCF").Value = .IcPermitirDescontoItemCF
                Else
                    cmd.Parameters("@Ic_PermitirDescontoItemCF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirGerarSintegraSemFechamentoDiario) Then
                    cmd.Parameters("@Ic_PermitirGerarSintegraSemFechamentoDiario").Value = .IcPermitirGerarSintegraSemFechamentoDiario
                Else
                    cmd.Parameters("@Ic_PermitirGerarSintegraSemFechamentoDiario").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirLancamentoContaAPagarSemContrapartida) Then
                    cmd.Parameters("@Ic_PermitirLancamentoContaAPagarSemContrapartida").Value = .IcPermitirLancamentoContaAPagarSemContrapartida
                Else
                    cmd.Parameters("@Ic_PermitirLancamentoContaAPagarSemContrapartida").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirLancamentoManualCaixaGeral) Then
                    cmd.Parameters("@Ic_PermitirLancamentoManualCaixaGeral").Value = .IcPermitirLancamentoManualCaixaGeral
                Else
                    cmd.Parameters("@Ic_PermitirLancamentoManualCaixaGeral").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirLancamentoManualContaBanco) Then
                    cmd.Parameters("@Ic_PermitirLancamentoManualContaBanco").Value = .IcPermitirLancamentoManualContaBanco
                Else
                    cmd.Parameters("@Ic_PermitirLancamentoManualContaBanco").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirSelecionarMuitosAbastecimentoNaBaixa) Then
                    ' IcPermitirSelecionarMuitosAbastecimentoNaBaixa and
                    ' IcPermitirTransferenciaAbastecimento after it are written independently of
                    ' the Qt limits further down, such as QtMaximoAbastecimentoPorCupom.
                    cmd.Parameters("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa").Value = .IcPermitirSelecionarMuitosAbastecimentoNaBaixa
                Else
                    cmd.Parameters("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirTransferenciaAbastecimento) Then
                    cmd.Parameters("@Ic_PermitirTransferenciaAbastecimento").Value = .IcPermitirTransferenciaAbastecimento
                Else
                    cmd.Parameters("@Ic_PermitirTransferenciaAbastecimento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPorPadraoSelecionarEmissaoAutomaticaDeCupom) Then
                    cmd.Parameters("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom").Value = .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom
                Else
                    cmd.Parameters("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    ' IcSincronizado is taken from the BO like any other flag. This method neither
                    ' sets nor resets it, so a BO marked as synchronized is inserted that way.
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcUtilizaCartaoIdentificarCliente) Then
                    cmd.Parameters("@Ic_UtilizaCartaoIdentificarCliente").Value = .IcUtilizaCartaoIdentificarCliente
                Else
                    cmd.Parameters("@Ic_UtilizaCartaoIdentificarCliente").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcUtilizaColetaDeSangria) Then
                    cmd.Parameters("@Ic_UtilizaColetaDeSangria").Value = .IcUtilizaColetaDeSangria
                Else
                    cmd.Parameters("@Ic_UtilizaColetaDeSangria").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcUtilizaTransferenciaEmbalagem) Then
                    cmd.Parameters("@Ic_UtilizaTransferenciaEmbalagem").Value = .IcUtilizaTransferenciaEmbalagem
                Else
                    cmd.Parameters("@Ic_UtilizaTransferenciaEmbalagem").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcVerificarCheckSumNoFechamento) Then
                    cmd.Parameters("@Ic_VerificarCheckSumNoFechamento").Value = .IcVerificarCheckSumNoFechamento
                Else
                    cmd.Parameters("@Ic_VerificarCheckSumNoFechamento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcPermitirConciliacaoSeDiaFechado) Then
                    ' IcPermitirConciliacaoSeDiaFechado is the last Ic member in this run. Members
                    ' after it switch between Is Nothing and IsDBNull again, so check each one's
                    ' test before copying its pattern.
                    cmd.Parameters("@Ic_PermitirConciliacaoSeDiaFechado").Value = .IcPermitirConciliacaoSeDiaFechado
                Else
                    cmd.Parameters("@Ic_PermitirConciliacaoSeDiaFechado").Value = Convert.DBNull
                End If
                If Not .NmMensagemBoleta Is Nothing Then
                    ' NmMensagemBoleta uses Is Nothing. For example, NmMensagemBoleta = "" inserts
                    ' an empty text, and Nothing inserts NULL.
                    cmd.Parameters("@Nm_MensagemBoleta").Value = .NmMensagemBoleta
                Else
                    cmd.Parameters("@Nm_MensagemBoleta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    ' NoChecksumPAF is passed through unchanged. No checksum is computed or
                    ' checked here, so the stored value is whatever the BO carries.
                    cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoMetodoApropriacaoCreditoPisCofins) Then
                    ' The No members from here to NoTipoTributacaoFederal all use IsDBNull. If any
                    ' of them used the zero rule instead, a stored 0 would turn into NULL.
                    cmd.Parameters("@No_MetodoApropriacaoCreditoPisCofins").Value = .NoMetodoApropriacaoCreditoPisCofins
                Else
                    cmd.Parameters("@No_MetodoApropriacaoCreditoPisCofins").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoControleVendaCartao) Then
                    cmd.Parameters("@No_ModoControleVendaCartao").Value = .NoModoControleVendaCartao
                Else
                    cmd.Parameters("@No_ModoControleVendaCartao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoOpcaoGeracaoMFeMFDNaAberturaDoMes) Then
                    cmd.Parameters("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes").Value = .NoOpcaoGeracaoMFeMFDNaAberturaDoMes
                Else
                    cmd.Parameters("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoRegimeEscrituracao) Then
                    cmd.Parameters("@No_RegimeEscrituracao").Value = .NoRegimeEscrituracao
                Else
                    cmd.Parameters("@No_RegimeEscrituracao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoDescontoPadraoCF) Then
                    cmd.Parameters("@No_TipoDescontoPadraoCF").Value = .NoTipoDescontoPadraoCF
                Else
                    cmd.Parameters("@No_TipoDescontoPadraoCF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoImpressaoBoleta) Then
                    cmd.Parameters("@No_TipoImpressaoBoleta").Value = .NoTipoImpressaoBoleta
                Else
                    cmd.Parameters("@No_TipoImpressaoBoleta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoRegistroICMS) Then
                    cmd.Parameters("@No_TipoRegistroICMS").Value = .NoTipoRegistroICMS
                Else
                    cmd.Parameters("@No_TipoRegistroICMS").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoRelatorioAnaliticoDoCaixa) Then
                    cmd.Parameters("@No_TipoRelatorioAnaliticoDoCaixa").Value = .NoTipoRelatorioAnaliticoDoCaixa
                Else
                    cmd.Parameters("@No_TipoRelatorioAnaliticoDoCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoSpedPisCofins) Then
                    cmd.Parameters("@No_TipoSpedPisCofins").Value = .NoTipoSpedPisCofins
                Else
                    cmd.Parameters("@No_TipoSpedPisCofins").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoTelaInicialDeVendas) Then
                    cmd.Parameters("@No_TipoTelaInicialDeVendas").Value = .NoTipoTelaInicialDeVendas
                Else
                    cmd.Parameters("@No_TipoTelaInicialDeVendas").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoTributacaoFederal) Then
                    cmd.Parameters("@No_TipoTributacaoFederal").Value = .NoTipoTributacaoFederal
                Else
                    cmd.Parameters("@No_TipoTributacaoFederal").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoUltimoNsuDeNfe) Then
                    ' No increment or comparison with stored rows happens here. The number the BO
                    ' holds in NoUltimoNsuDeNfe is the number inserted.
                    cmd.Parameters("@No_UltimoNsuDeNfe").Value = .NoUltimoNsuDeNfe
                Else
                    cmd.Parameters("@No_UltimoNsuDeNfe").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtBloqAutCredito) Then
                    ' Quantities use IsDBNull, so 0 is a real quantity here. QtBloqAutCredito = 0
                    ' stores 0, while a code under the zero rule, such as CdPessoaUsuaria = 0,
                    ' stores NULL.
                    cmd.Parameters("@Qt_BloqAutCredito").Value = .QtBloqAutCredito
                Else
                    cmd.Parameters("@Qt_BloqAutCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCanCredito) Then
                    cmd.Parameters("@Qt_CanCredito").Value = .QtCanCredito
                Else
                    cmd.Parameters("@Qt_CanCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCaracterPesoBalanca) Then
                    cmd.Parameters("@Qt_CaracterPesoBalanca").Value = .QtCaracterPesoBalanca
                Else
                    cmd.Parameters("@Qt_CaracterPesoBalanca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCaractersCodigoProdutoBalanca) Then
                    ' QtCaracterPesoBalanca, QtCaractersCodigoProdutoBalanca and
                    ' QtCaracterValorTotalBalanca are written separately. Their sum is not checked
                    ' here against any total length.
                    cmd.Parameters("@Qt_CaractersCodigoProdutoBalanca").Value = .QtCaractersCodigoProdutoBalanca
                Else
                    cmd.Parameters("@Qt_CaractersCodigoProdutoBalanca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCaracterValorTotalBalanca) Then
                    cmd.Parameters("@Qt_CaracterValorTotalBalanca").Value = .QtCaracterValorTotalBalanca
                Else
                    cmd.Parameters("@Qt_CaracterValorTotalBalanca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCarCob1) Then
                    cmd.Parameters("@Qt_CarCob1").Value = .QtCarCob1
                Else
                    cmd.Parameters("@Qt_CarCob1").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCarCob2) Then
                    cmd.Parameters("@Qt_CarCob2").Value = .QtCarCob2
                Else
                    cmd.Parameters("@Qt_CarCob2").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCarCob3) Then
                    cmd.Parameters("@Qt_CarCob3").Value = .QtCarCob3
                Else
                    cmd.Parameters("@Qt_CarCob3").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasAtrasoPermitirLibCredito) Then
                    ' Day counts are copied without bounds. A negative
                    ' QtDiasAtrasoPermitirLibCredito, such as -5, reaches the database as -5.
                    cmd.Parameters("@Qt_DiasAtrasoPermitirLibCredito").Value = .QtDiasAtrasoPermitirLibCredito
                Else
                    cmd.Parameters("@Qt_DiasAtrasoPermitirLibCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasCompensacaoChequeLimiteCredito) Then
                    cmd.Parameters("@Qt_DiasCompensacaoChequeLimiteCredito").Value = .QtDiasCompensacaoChequeLimiteCredito
                Else
                    cmd.Parameters("@Qt_DiasCompensacaoChequeLimiteCredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasConCobIns) Then
                    cmd.Parameters("@Qt_DiasConCobIns").Value = .QtDiasConCobIns
                Else
                    cmd.Parameters("@Qt_DiasConCobIns").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasPermitidoAbrirCaixaAntigo) Then
                    cmd.Parameters("@Qt_DiasPermitidoAbrirCaixaAntigo").Value = .QtDiasPermitidoAbrirCaixaAntigo
                Else
                    cmd.Parameters("@Qt_DiasPermitidoAbrirCaixaAntigo").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasPermitirMovimentoAposUltimoFechamento) Then
                    cmd.Parameters("@Qt_DiasPermitirMovimentoAposUltimoFechamento").Value = .QtDiasPermitirMovimentoAposUltimoFechamento
                Else
                    cmd.Parameters("@Qt_DiasPermitirMovimentoAposUltimoFechamento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDiasSemCobrarJuros) Then
                    cmd.Parameters("@Qt_DiasSemCobrarJuros").Value = .QtDiasSemCobrarJuros
                Else
                    cmd.Parameters("@Qt_DiasSemCobrarJuros").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtMaximaMostrarAbastecimentosPendentes) Then
                    ' QtMaximaMostrarAbastecimentosPendentes and the limits that follow are stored
                    ' as given. A 0 is stored as 0, not as NULL, because these use IsDBNull.
                    cmd.Parameters("@Qt_MaximaMostrarAbastecimentosPendentes").Value = .QtMaximaMostrarAbastecimentosPendentes
                Else
                    cmd.Parameters("@Qt_MaximaMostrarAbastecimentosPendentes").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtMaximaTransfEmbalagem) Then
                    cmd.Parameters("@Qt_MaximaTransfEmbalagem").Value = .QtMaximaTransfEmbalagem
                Else
                    cmd.Parameters("@Qt_MaximaTransfEmbalagem").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtMaximoAbastecimentoPorCupom) Then
                    cmd.Parameters("@Qt_MaximoAbastecimentoPorCupom").Value = .QtMaximoAbastecimentoPorCupom
                Else
                    cmd.Parameters("@Qt_MaximoAbastecimentoPorCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtProAdmCobranca) Then
                    cmd.Parameters("@Qt_ProAdmCobranca").Value = .QtProAdmCobranca
                Else
                    cmd.Parameters("@Qt_ProAdmCobranca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtSegundosBaixarAbastecimentoSemBaixaAutomatica) Then
                    ' QtSegundosBaixarAbastecimentoSemBaixaAutomatica is sent as held. No unit
                    ' conversion happens in this method, so 90 stays 90.
                    cmd.Parameters("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica").Value = .QtSegundosBaixarAbastecimentoSemBaixaAutomatica
                Else
                    cmd.Parameters("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxCofins) Then
                    ' Rates are sent without scaling or rounding in this method. For example, 7.6
                    ' in TxCofins is sent as 7.6, and any precision limit comes from the parameter
                    ' or the column.
                    cmd.Parameters("@Tx_Cofins").Value = .TxCofins
                Else
                    cmd.Parameters("@Tx_Cofins").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxComissaoPadrao) Then
                    cmd.Parameters("@Tx_ComissaoPadrao").Value = .TxComissaoPadrao
                Else
                    cmd.Parameters("@Tx_ComissaoPadrao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxIss) Then
                    cmd.Parameters("@Tx_Iss").Value = .TxIss
                Else
                    cmd.Parameters("@Tx_Iss").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxMargemTransferenciaEmbalagemMaxima) Then
                    ' TxMargemTransferenciaEmbalagemMaxima and
                    ' TxMargemTransferenciaEmbalagemMinima are written independently. A BO with
                    ' the minimum above the maximum, such as 10 and 5, is inserted without
                    ' objection from this method.
                    cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMaxima").Value = .TxMargemTransferenciaEmbalagemMaxima
                Else
                    cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMaxima").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxMargemTransferenciaEmbalagemMinima) Then
                    cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMinima").Value = .TxMargemTransferenciaEmbalagemMinima
                Else
                    cmd.Parameters("@Tx_MargemTransferenciaEmbalagemMinima").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxMaxPerdaSobra) Then
                    cmd.Parameters("@Tx_MaxPerdaSobra").Value = .TxMaxPerdaSobra
                Else
                    cmd.Parameters("@Tx_MaxPerdaSobra").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxMora) Then
                    ' TxMora and TxPis are copied like the other rates. 0 is stored as 0, because
                    ' IsDBNull rejects only DBNull.Value.
                    cmd.Parameters("@Tx_Mora").Value = .TxMora
                Else
                    cmd.Parameters("@Tx_Mora").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxPis) Then
                    cmd.Parameters("@Tx_Pis").Value = .TxPis
                Else
                    cmd.Parameters("@Tx_Pis").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlChequeMaior) Then
                    ' Money values from VlChequeMaior on use IsDBNull as well. A 0 amount is
                    ' stored as 0, and NULL appears only when the BO holds DBNull.Value.
                    cmd.Parameters("@Vl_ChequeMaior").Value = .VlChequeMaior
                Else
                    cmd.Parameters("@Vl_ChequeMaior").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta) Then
                    ' VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta and VlDespesaBoleta are
                    ' stored side by side. Nothing here ties one to the other, so either can be
                    ' NULL while the other holds an amount.
                    cmd.Parameters("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta").Value = .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta
                Else
                    cmd.Parameters("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDespesaBoleta) Then
                    cmd.Parameters("@Vl_DespesaBoleta").Value = .VlDespesaBoleta
                Else
                    cmd.Parameters("@Vl_DespesaBoleta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPadraoLimiteCreditoCliente) Then
                    ' VlPadraoLimiteCreditoCliente is stored as given. Negative amounts are not
                    ' filtered here.
                    cmd.Parameters("@Vl_PadraoLimiteCreditoCliente").Value = .VlPadraoLimiteCreditoCliente
                Else
                    cmd.Parameters("@Vl_PadraoLimiteCreditoCliente").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoMostrarPendenciaNoAcertoAbastecimento) Then
                    ' NoModoMostrarPendenciaNoAcertoAbastecimento sits among the money values but
                    ' follows the same IsDBNull test as the other No modes.
                    cmd.Parameters("@No_ModoMostrarPendenciaNoAcertoAbastecimento").Value = .NoModoMostrarPendenciaNoAcertoAbastecimento
                Else
                    cmd.Parameters("@No_ModoMostrarPendenciaNoAcertoAbastecimento").Value = Convert.DBNull
                End If
                ' Visual Basic string <> treats Nothing as equal to String.Empty, so both Nothing
                ' and "" become null here. This differs from the Is Nothing tests above, where ""
                ' is kept. A value of only spaces is still stored as given.
                If .DsRNTRC <> String.Empty Then
                    ' Trace: Nothing <> "" and "" <> "" are both False and take the Else branch,
                    ' sending NULL. "X" <> "" is True and sends "X".
                    cmd.Parameters("@Ds_RNTRC").Value = .DsRNTRC
                Else
                    cmd.Parameters("@Ds_RNTRC").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcUtilizaFluxoDeCaixa) Then
                    ' IcUtilizaFluxoDeCaixa and IcValidarFechamentoCartaoComCaixasNoFechamento
                    ' after it go back to the IsDBNull test used by the other flags.
                    cmd.Parameters("@Ic_UtilizaFluxoDeCaixa").Value = .IcUtilizaFluxoDeCaixa
                Else
                    cmd.Parameters("@Ic_UtilizaFluxoDeCaixa").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcValidarFechamentoCartaoComCaixasNoFechamento) Then
                    cmd.Parameters("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento").Value = .IcValidarFechamentoCartaoComCaixasNoFechamento
                Else
                    cmd.Parameters("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento").Value = Convert.DBNull
                End If


                'IcPermitirAlterarNotaFaturamento
                If Not IsDBNull(.IcPermitirAlterarNotaFaturamento) Then
                    ' Each remaining member still needs its parameter declared on the command
                    ' under exactly the name written here. Their position after the others has no
                    ' effect on the inserted row.
                    cmd.Parameters("@Ic_PermitirAlterarNotaFaturamento").Value = .IcPermitirAlterarNotaFaturamento
                Else
                    cmd.Parameters("@Ic_PermitirAlterarNotaFaturamento").Value = Convert.DBNull
                End If

                'IcPermitirSomenteCaixaSequencial1
                If Not IsDBNull(.IcPermitirSomenteCaixaSequencial1) Then
                    ' IcPermitirSomenteCaixaSequencial1 is stored as held. Its suffix is part of
                    ' the parameter name and must match the command as written.
                    cmd.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = .IcPermitirSomenteCaixaSequencial1
                Else
                    cmd.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = Convert.DBNull
                End If

                'IcExportarNotaDeEntradaSemCredito
                If Not IsDBNull(.IcExportarNotaDeEntradaSemCredito) Then
                    ' IcExportarNotaDeEntradaSemCredito is written independently of
                    ' IcExportaNotaConsumoPisCofins earlier. The two export flags do not affect
                    ' each other here.
                    cmd.Parameters("@Ic_ExportarNotaDeEntradaSemCredito").Value = .IcExportarNotaDeEntradaSemCredito
                Else
                    cmd.Parameters("@Ic_ExportarNotaDeEntradaSemCredito").Value = Convert.DBNull
                End If
                'IcPermitirCupomAcertadoParaClienteBloqueado
                If Not IsDBNull(.IcPermitirCupomAcertadoParaClienteBloqueado) Then
                    ' @Ic_PermitirCupomAcertadoParaClienteBloqueado is set here and again further
                    ' down from the same member. Whatever the later assignment writes is what
                    ' execution sends.
                    cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = .IcPermitirCupomAcertadoParaClienteBloqueado
                Else
                    cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = Convert.DBNull
                End If
                'CdTipoApuracaoPisCofins
                If Not IsDBNull(.CdTipoApuracaoPisCofins) Then
                    ' CdTipoApuracaoPisCofins uses IsDBNull, unlike the Cd codes tested with <> 0
                    ' above. A 0 here is stored as 0.
                    cmd.Parameters("@Cd_TipoApuracaoPisCofins").Value = .CdTipoApuracaoPisCofins
                Else
                    cmd.Parameters("@Cd_TipoApuracaoPisCofins").Value = Convert.DBNull
                End If
                'DsSerieCertificadoNfe
                If Not .DsSerieCertificadoNfe Is Nothing Then
                    ' Only Nothing becomes null. An empty series string is sent as "".
                    cmd.Parameters("@Ds_SerieCertificadoNfe").Value = .DsSerieCertificadoNfe
                Else
                    cmd.Parameters("@Ds_SerieCertificadoNfe").Value = Convert.DBNull
                End If
                'FlControlarLimiteCreditoVendaCheque
                If Not IsDBNull(.FlControlarLimiteCreditoVendaCheque) Then
                    ' FlControlarLimiteCreditoVendaCheque is stored apart from
                    ' QtDiasCompensacaoChequeLimiteCredito and VlPadraoLimiteCreditoCliente. Any
                    ' combination of the three is inserted as given.
                    cmd.Parameters("@Fl_ControlarLimiteCreditoVendaCheque").Value = .FlControlarLimiteCreditoVendaCheque
                Else
                    cmd.Parameters("@Fl_ControlarLimiteCreditoVendaCheque").Value = Convert.DBNull
                End If
                'IcPermitirCupomAcertadoParaClienteBloqueado
                If Not IsDBNull(.IcPermitirCupomAcertadoParaClienteBloqueado) Then
                    ' This assigns the same parameter a second time, from the same member. The
                    ' later assignment replaces the earlier one, and because both read one value,
                    ' the parameter sent is the same.
                    cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = .IcPermitirCupomAcertadoParaClienteBloqueado
                Else
                    cmd.Parameters("@Ic_PermitirCupomAcertadoParaClienteBloqueado").Value = Convert.DBNull
                End If
                'QtAbastecimentoPorCupomEmEmissaoAutomatica
                If Not IsDBNull(.QtAbastecimentoPorCupomEmEmissaoAutomatica) Then
                    ' QtAbastecimentoPorCupomEmEmissaoAutomatica and QtMaximoAbastecimentoPorCupom
                    ' are not compared here. Either one may be larger in the stored row.
                    cmd.Parameters("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica").Value = .QtAbastecimentoPorCupomEmEmissaoAutomatica
                Else
                    cmd.Parameters("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica").Value = Convert.DBNull
                End If
                'NoModoAjusteKardexComLmc
                If Not IsDBNull(.NoModoAjusteKardexComLmc) Then
                    ' NoModoAjusteKardexComLmc follows the No mode rule. DBNull.Value gives NULL,
                    ' and any number, including 0, is stored as given.
                    cmd.Parameters("@No_ModoAjusteKardexComLmc").Value = .NoModoAjusteKardexComLmc
                Else
                    cmd.Parameters("@No_ModoAjusteKardexComLmc").Value = Convert.DBNull
                End If
                'IcPermitirIncluirChequeTrocoNoTroco
                If Not IsDBNull(.IcPermitirIncluirChequeTrocoNoTroco) Then
                    ' IcPermitirIncluirChequeTrocoNoTroco is written without regard to
                    ' CdTipoRecebimentoChequeTroco. That code may be NULL while this flag is on.
                    cmd.Parameters("@Ic_PermitirIncluirChequeTrocoNoTroco").Value = .IcPermitirIncluirChequeTrocoNoTroco
                Else
                    cmd.Parameters("@Ic_PermitirIncluirChequeTrocoNoTroco").Value = Convert.DBNull
                End If
                'IcExigirDataAbastecimentoIgualDataDoCaixa
                If Not IsDBNull(.IcExigirDataAbastecimentoIgualDataDoCaixa) Then
                    ' IcExigirDataAbastecimentoIgualDataDoCaixa and
                    ' IcUsarDataAberturaCaixaNoLancamentoCaixaGeral after it are separate columns.
                    ' No rule here connects them.
                    cmd.Parameters("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa").Value = .IcExigirDataAbastecimentoIgualDataDoCaixa
                Else
                    cmd.Parameters("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa").Value = Convert.DBNull
                End If
                'IcUsarDataAberturaCaixaNoLancamentoCaixaGeral
                If Not IsDBNull(.IcUsarDataAberturaCaixaNoLancamentoCaixaGeral) Then
                    cmd.Parameters("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral").Value = .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral
                Else
                    cmd.Parameters("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral").Value = Convert.DBNull
                End If
                'NoModoCalcularAcumuloVeiculo
                If Not IsDBNull(.NoModoCalcularAcumuloVeiculo) Then
                    ' NoModoCalcularAcumuloVeiculo is the last parameter filled. Every parameter
                    ' must hold its value before the execution below, which sends them all in one
                    ' statement.
                    cmd.Parameters("@No_ModoCalcularAcumuloVeiculo").Value = .NoModoCalcularAcumuloVeiculo
                Else
                    cmd.Parameters("@No_ModoCalcularAcumuloVeiculo").Value = Convert.DBNull
                End If

            End With
            ' Only the execution is guarded. A parameter name missing from the command throws
            ' earlier, while the values are set, and that error is not wrapped in
            ' ExecuteSqlException.
            Try
                ' This method does not open, close or commit anything itself. The statement runs
                ' on whatever connection the command was built from.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                ' SQL Server errors are wrapped so the message carries the statement and its
                ' parameters, built by MergeSqlEParametro from cmd and the error. The original
                ' SqlException stays as the inner exception. Every parameter is already set at
                ' this point, so the report shows exactly the values that were sent.
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                ' Exceptions other than SqlException leave the method as the same exception
                ' object. They are not wrapped, so they do not carry the statement details that
                ' the SqlException branch adds.
                Throw ex
            End Try

        End With

    End Sub

End Class
