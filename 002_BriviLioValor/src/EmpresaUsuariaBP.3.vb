' Loads the one settings row of a company user for a given code and turns it into an
' EmpresaUsuariaBO, or returns Nothing when the query yields no row. Control runs in a fixed
' order: the code is checked for zero, FabricaDeDados supplies a DAL, the connection on BDados is
' opened, the "Consultar" permission is checked, the DAL's _obter returns a DbDataReader (the type
' this Imports brings in), and each column of the first row is copied into a property with a typed
' conversion. The same BDados instance opens the connection, is handed to _obter and is passed to
' the new object's constructor. The Finally closes the connection and then the reader, whether the
' load ends normally or with an exception.
Imports System.Data.Common

Partial Public Class EmpresaUsuariaBP

    ''' <summary>
    ''' Loads the settings of the company that uses the system for the given code. It returns
    ''' Nothing when no row is found and throws when the code is zero or the user may not consult.
    ''' Otherwise it returns an object with every property set, using a default wherever the column
    ''' is null.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As EmpresaUsuariaBO

        ' Only zero is rejected here. Negative codes are not checked and go on to the query.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da EmpresaUsuaria, não foi informado o código para pesquisa")

        ' The DAL is obtained before the Try, so a failure here happens before any connection is
        ' opened and the Finally does not run.
        Dim fabricaDados As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        ' Declared outside the Try, so the Finally can reach it.
        Dim dr As DbDataReader = Nothing
        ' Stays Nothing unless a row is read, and that Nothing is what the method returns when no
        ' row is found.
        Dim EmpresaUsuariaR As EmpresaUsuariaBO = Nothing

        ' Everything from here to End Try shares one exit path. An exception from any step goes to
        ' the Catch, which rethrows the same exception object. The Finally then releases whatever
        ' was opened before the exception leaves the method.
        Try
            ' Opening the connection inside the Try means the Finally calls FecharConexao whether
            ' the opening itself, the permission check, the query or any conversion below fails.
            BDados.AbrirConexao()

            ' The permission check comes before the query, so a user without "Consultar" gets
            ' ErroGenericoException and nothing is read from the table.
            If Not _acessoPermitido("Consultar") Then
                ' ErroGenericoException passes through the Catch below unchanged in type and
                ' message, so a caller can catch it by its own type. The connection opened just
                ' above is still closed by the Finally, and dr is still Nothing at this point.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' _obter gets the same BDados whose connection was opened above. The reader it returns
            ' is stored in dr before anything is read, so the Finally can close it. Obter's own
            ' statements never assign CdPessoaUsuaria, even though it is declared ByRef. The
            ' columns named below must match what this reader exposes, so renaming or dropping one
            ' in the query means changing the matching lookup here.
            dr = fabricaDados._obter(Me.BDados, CdPessoaUsuaria)

            ' Only the first row is read, and any further rows are ignored. With no row, the
            ' method returns Nothing rather than an empty object, so callers must test for Nothing
            ' before using the result.
            If dr.Read Then
                ' The new object receives the same BDados instance this method used.
                EmpresaUsuariaR = New EmpresaUsuariaBO(Me.BDados)
                ' Inside the With, each .Name refers to EmpresaUsuariaR. If any conversion below
                ' throws, the half-filled object is dropped. The exception leaves the method, the
                ' Return at the end is not reached, and callers never receive a partly loaded
                ' object.
                With EmpresaUsuariaR

                    ' Every column below follows one rule: DBNull becomes String.Empty, 0, False
                    ' or Nothing, so no property is left unset. Each name must exist in the result
                    ' set. A missing column makes the lookup by name throw
                    ' IndexOutOfRangeException, even when its value would have been null.
                    If dr("Cd_AtividadeEconomica") IsNot DBNull.Value Then
                        ' CStr keeps this code as text. A numeric value such as 4731 becomes
                        ' "4731", and a text value such as "0123" keeps its leading zero, which a
                        ' CInt read would drop to 123.
                        .CdAtividadeEconomica = CStr(dr("Cd_AtividadeEconomica"))
                    Else
                        .CdAtividadeEconomica = String.Empty
                    End If

                    ' Each test compares against DBNull.Value with IsNot. This reference check
                    ' works because DBNull.Value is the single DBNull instance. Every column is
                    ' looked up by name twice, once for the test and once for the value.
                    If dr("Cd_BancoEmissaoBoleta") IsNot DBNull.Value Then
                        ' CInt rounds a fractional value to the nearest even integer, so 2.5
                        ' becomes 2 and 3.5 becomes 4. A value outside the Int32 range raises
                        ' OverflowException. This holds for every CInt below.
                        .CdBancoEmissaoBoleta = CInt(dr("Cd_BancoEmissaoBoleta"))
                    Else
                        ' Because null maps to 0 here, a stored 0 and a missing value look the
                        ' same afterwards, so code reading CdBancoEmissaoBoleta cannot tell them
                        ' apart.
                        .CdBancoEmissaoBoleta = 0
                    End If

                    If dr("Cd_ContaContAcreFatura") IsNot DBNull.Value Then
                        ' CInt also accepts a text column holding digits, so "15" becomes 15. Text
                        ' that is not a number raises InvalidCastException, and the load ends
                        ' without returning an object.
                        .CdContaContAcreFatura = CInt(dr("Cd_ContaContAcreFatura"))
                    Else
                        .CdContaContAcreFatura = 0
                    End If

                    If dr("Cd_ContaContDesFatura") IsNot DBNull.Value Then
                        ' Cd_ContaContAcreFatura and this column are read independently. Nothing
                        ' here checks that they differ or that either is nonzero.
                        .CdContaContDesFatura = CInt(dr("Cd_ContaContDesFatura"))
                    Else
                        .CdContaContDesFatura = 0
                    End If

                    If dr("Cd_ContaContJurosRecebidos") IsNot DBNull.Value Then
                        .CdContaContJurosRecebidos = CInt(dr("Cd_ContaContJurosRecebidos"))
                    Else
                        .CdContaContJurosRecebidos = 0
                    End If

                    ' Unlike the Cd_ContaGerencial columns read just after it, which use CInt,
                    ' this one is read with CStr. Its property therefore holds text, and its
                    ' default is String.Empty rather than 0.
                    If dr("Cd_ContaGerencialEstoque") IsNot DBNull.Value Then
                        .CdContaGerencialEstoque = CStr(dr("Cd_ContaGerencialEstoque"))
                    Else
                        .CdContaGerencialEstoque = String.Empty
                    End If

                    If dr("Cd_ContaGerencialInadiplencia") IsNot DBNull.Value Then
                        .CdContaGerencialInadiplencia = CInt(dr("Cd_ContaGerencialInadiplencia"))
                    Else
                        .CdContaGerencialInadiplencia = 0
                    End If

                    If dr("Cd_ContaGerencialTaxaVendaComCartao") IsNot DBNull.Value Then
                        .CdContaGerencialTaxaVendaComCartao = CInt(dr("Cd_ContaGerencialTaxaVendaComCartao"))
                    Else
                        .CdContaGerencialTaxaVendaComCartao = 0
                    End If

                    If dr("Cd_ContaPerdaEvaporacao") IsNot DBNull.Value Then
                        .CdContaPerdaEvaporacao = CInt(dr("Cd_ContaPerdaEvaporacao"))
                    Else
                        .CdContaPerdaEvaporacao = 0
                    End If

                    ' Cd_Crc is another Cd_ column held as text, so a stored value is kept
                    ' character for character, letters and punctuation included.
                    If dr("Cd_Crc") IsNot DBNull.Value Then
                        .CdCrc = CStr(dr("Cd_Crc"))
                    Else
                        .CdCrc = String.Empty
                    End If

                    ' The two Cd_Fornecedor codes come from separate columns, and a null in one
                    ' leaves the other untouched.
                    If dr("Cd_FornecedorContador") IsNot DBNull.Value Then
                        .CdFornecedorContador = CInt(dr("Cd_FornecedorContador"))
                    Else
                        .CdFornecedorContador = 0
                    End If

                    If dr("Cd_FornecedorEscritorioContabilidade") IsNot DBNull.Value Then
                        .CdFornecedorEscritorioContabilidade = CInt(dr("Cd_FornecedorEscritorioContabilidade"))
                    Else
                        .CdFornecedorEscritorioContabilidade = 0
                    End If

                    If dr("Cd_GrupoClientePadrao") IsNot DBNull.Value Then
                        .CdGrupoClientePadrao = CInt(dr("Cd_GrupoClientePadrao"))
                    Else
                        .CdGrupoClientePadrao = 0
                    End If

                    ' Taken from the row, not from the argument. Null gives 0.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    ' No_ columns hold numeric option codes, and null gives 0. The same holds for
                    ' the other No_ columns below.
                    If dr("No_OpcaoTributacaoReceitaFederal") IsNot DBNull.Value Then
                        .NoOpcaoTributacaoReceitaFederal = CInt(dr("No_OpcaoTributacaoReceitaFederal"))
                    Else
                        .NoOpcaoTributacaoReceitaFederal = 0
                    End If

                    ' The three Cd_TipoContaAReceberFaturamento columns are read one by one with
                    ' CInt. A null in any of them gives 0 for that property alone.
                    If dr("Cd_TipoContaAReceberFaturamentoCartaFrete") IsNot DBNull.Value Then
                        .CdTipoContaAReceberFaturamentoCartaFrete = CInt(dr("Cd_TipoContaAReceberFaturamentoCartaFrete"))
                    Else
                        .CdTipoContaAReceberFaturamentoCartaFrete = 0
                    End If

                    If dr("Cd_TipoContaAReceberFaturamentoVale") IsNot DBNull.Value Then
                        .CdTipoContaAReceberFaturamentoVale = CInt(dr("Cd_TipoContaAReceberFaturamentoVale"))
                    Else
                        .CdTipoContaAReceberFaturamentoVale = 0
                    End If

                    If dr("Cd_TipoContaAReceberFaturamentoVendaCartao") IsNot DBNull.Value Then
                        .CdTipoContaAReceberFaturamentoVendaCartao = CInt(dr("Cd_TipoContaAReceberFaturamentoVendaCartao"))
                    Else
                        .CdTipoContaAReceberFaturamentoVendaCartao = 0
                    End If

                    If dr("Cd_TipoLanCCBancariaDeposito") IsNot DBNull.Value Then
                        ' CByte accepts only 0 to 255. A stored value such as 300 or -1 raises
                        ' OverflowException here, which ends the whole load and returns no object.
                        ' The same applies to every CByte below.
                        .CdTipoLanCCBancariaDeposito = CByte(dr("Cd_TipoLanCCBancariaDeposito"))
                    Else
                        .CdTipoLanCCBancariaDeposito = 0
                    End If

                    ' Cd_TipoNfFaturamento is narrowed with CByte, unlike most Cd_ codes here,
                    ' which use CInt. A stored 256 therefore fails here, while the same number in
                    ' a CInt column would load.
                    If dr("Cd_TipoNfFaturamento") IsNot DBNull.Value Then
                        .CdTipoNfFaturamento = CByte(dr("Cd_TipoNfFaturamento"))
                    Else
                        .CdTipoNfFaturamento = 0
                    End If

                    ' Cd_TipoRecebimentoChequeTroco goes back to CInt, so any value up to
                    ' 2147483647 is accepted for it.
                    If dr("Cd_TipoRecebimentoChequeTroco") IsNot DBNull.Value Then
                        .CdTipoRecebimentoChequeTroco = CInt(dr("Cd_TipoRecebimentoChequeTroco"))
                    Else
                        .CdTipoRecebimentoChequeTroco = 0
                    End If

                    ' Null becomes String.Empty, so callers never get Nothing for this or the
                    ' other string properties filled the same way.
                    If dr("Ds_MensagemFatura") IsNot DBNull.Value Then
                        .DsMensagemFatura = CStr(dr("Ds_MensagemFatura"))
                    Else
                        .DsMensagemFatura = String.Empty
                    End If

                    ' CStr returns a string value as it is. It does not trim spaces or change line
                    ' breaks, so a message saved with trailing blanks keeps them.
                    If dr("Ds_MensagemPDV") IsNot DBNull.Value Then
                        .DsMensagemPDV = CStr(dr("Ds_MensagemPDV"))
                    Else
                        .DsMensagemPDV = String.Empty
                    End If

                    If dr("Ds_ObservacaoChequeEmitido") IsNot DBNull.Value Then
                        .DsObservacaoChequeEmitido = CStr(dr("Ds_ObservacaoChequeEmitido"))
                    Else
                        .DsObservacaoChequeEmitido = String.Empty
                    End If

                    ' Ds_PerfilSped is kept as text with no check against a list of allowed
                    ' values. Whatever the row holds reaches the property.
                    If dr("Ds_PerfilSped") IsNot DBNull.Value Then
                        .DsPerfilSped = CStr(dr("Ds_PerfilSped"))
                    Else
                        .DsPerfilSped = String.Empty
                    End If

                    ' Ds_ReceitaPadraoCofinsM605 and Ds_ReceitaPadraoPisM205 are read as two
                    ' separate strings, and this method does not relate them to each other.
                    If dr("Ds_ReceitaPadraoCofinsM605") IsNot DBNull.Value Then
                        .DsReceitaPadraoCofinsM605 = CStr(dr("Ds_ReceitaPadraoCofinsM605"))
                    Else
                        .DsReceitaPadraoCofinsM605 = String.Empty
                    End If

                    If dr("Ds_ReceitaPadraoPisM205") IsNot DBNull.Value Then
                        .DsReceitaPadraoPisM205 = CStr(dr("Ds_ReceitaPadraoPisM205"))
                    Else
                        .DsReceitaPadraoPisM205 = String.Empty
                    End If

                    If dr("Ds_TextoFinalCF") IsNot DBNull.Value Then
                        .DsTextoFinalCF = CStr(dr("Ds_TextoFinalCF"))
                    Else
                        .DsTextoFinalCF = String.Empty
                    End If

                    If dr("Ds_TituloColunaResumoRecebimentosCaixa") IsNot DBNull.Value Then
                        .DsTituloColunaResumoRecebimentosCaixa = CStr(dr("Ds_TituloColunaResumoRecebimentosCaixa"))
                    Else
                        .DsTituloColunaResumoRecebimentosCaixa = String.Empty
                    End If

                    ' If the property is a plain Date, Nothing stores Date.MinValue, not an empty
                    ' value, and callers testing for "no date" must compare against that. If it is
                    ' Nullable(Of Date), Nothing leaves it without a value. The same holds for the
                    ' other Dt_ columns below.
                    If dr("Dt_InicialContEstoque") IsNot DBNull.Value Then
                        ' With a date column, CDate returns the value unchanged, time of day
                        ' included, so nothing here truncates it to midnight. A text column would
                        ' instead be parsed under the current culture, and text that is not a date
                        ' raises InvalidCastException.
                        .DtInicialContEstoque = CDate(dr("Dt_InicialContEstoque"))
                    Else
                        .DtInicialContEstoque = Nothing
                    End If

                    ' This date is read independently of Ic_ControlarAtivoPassivoEmContaGerencial
                    ' further down. The row can carry either one without the other, and nothing
                    ' here checks them against each other.
                    If dr("Dt_InicioControleAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then
                        .DtInicioControleAtivoPassivoEmContaGerencial = CDate(dr("Dt_InicioControleAtivoPassivoEmContaGerencial"))
                    Else
                        .DtInicioControleAtivoPassivoEmContaGerencial = Nothing
                    End If

                    ' Each remaining Dt_ column is tested on its own. A row with some dates null
                    ' and others set loads with only the null ones left at Nothing.
                    If dr("Dt_UltimaRotinaDiaria") IsNot DBNull.Value Then
                        .DtUltimaRotinaDiaria = CDate(dr("Dt_UltimaRotinaDiaria"))
                    Else
                        .DtUltimaRotinaDiaria = Nothing
                    End If

                    If dr("Dt_UltimoFechamento") IsNot DBNull.Value Then
                        .DtUltimoFechamento = CDate(dr("Dt_UltimoFechamento"))
                    Else
                        .DtUltimoFechamento = Nothing
                    End If

                    If dr("Dt_UltimoFechamentoFiscal") IsNot DBNull.Value Then
                        .DtUltimoFechamentoFiscal = CDate(dr("Dt_UltimoFechamentoFiscal"))
                    Else
                        .DtUltimoFechamentoFiscal = Nothing
                    End If

                    If dr("Dt_UltimoVerificacaoAbastecimentoRemanescente") IsNot DBNull.Value Then
                        .DtUltimoVerificacaoAbastecimentoRemanescente = CDate(dr("Dt_UltimoVerificacaoAbastecimentoRemanescente"))
                    Else
                        .DtUltimoVerificacaoAbastecimentoRemanescente = Nothing
                    End If

                    ' Fl_ flags are kept as Byte rather than Boolean, so values other than 0 and 1
                    ' are kept as stored. Null gives 0.
                    If dr("Fl_BloqAutCredito") IsNot DBNull.Value Then
                        ' If the column is boolean, CByte turns True into 255, not 1, and False
                        ' into 0. A caller comparing FlBloqAutCredito with 1 has to allow for
                        ' that.
                        .FlBloqAutCredito = CByte(dr("Fl_BloqAutCredito"))
                    Else
                        .FlBloqAutCredito = 0
                    End If

                    If dr("Fl_CanCredito") IsNot DBNull.Value Then
                        .FlCanCredito = CByte(dr("Fl_CanCredito"))
                    Else
                        .FlCanCredito = 0
                    End If

                    ' Fl_CarCob1 to Fl_CarCob3 share their suffixes with Qt_CarCob1 to Qt_CarCob3
                    ' further down. Both sets are read with CByte, but each column is loaded
                    ' separately.
                    If dr("Fl_CarCob1") IsNot DBNull.Value Then
                        .FlCarCob1 = CByte(dr("Fl_CarCob1"))
                    Else
                        .FlCarCob1 = 0
                    End If

                    If dr("Fl_CarCob2") IsNot DBNull.Value Then
                        .FlCarCob2 = CByte(dr("Fl_CarCob2"))
                    Else
                        .FlCarCob2 = 0
                    End If

                    If dr("Fl_CarCob3") IsNot DBNull.Value Then
                        .FlCarCob3 = CByte(dr("Fl_CarCob3"))
                    Else
                        .FlCarCob3 = 0
                    End If

                    If dr("Fl_EmitirNfServicosDeCupom") IsNot DBNull.Value Then
                        ' CBool turns any nonzero number into True and zero into False. A string
                        ' column must hold "True" or "False", otherwise InvalidCastException is
                        ' raised and the load ends.
                        .FlEmitirNfServicosDeCupom = CBool(dr("Fl_EmitirNfServicosDeCupom"))
                    Else
                        .FlEmitirNfServicosDeCupom = False
                    End If

                    If dr("Fl_ImpNfFechamento") IsNot DBNull.Value Then
                        .FlImpNfFechamento = CBool(dr("Fl_ImpNfFechamento"))
                    Else
                        .FlImpNfFechamento = False
                    End If

                    If dr("Fl_ProAdmCobranca") IsNot DBNull.Value Then
                        .FlProAdmCobranca = CByte(dr("Fl_ProAdmCobranca"))
                    Else
                        .FlProAdmCobranca = 0
                    End If

                    If dr("Fl_SempreConsultarCheque") IsNot DBNull.Value Then
                        .FlSempreConsultarCheque = CByte(dr("Fl_SempreConsultarCheque"))
                    Else
                        .FlSempreConsultarCheque = 0
                    End If

                    ' From here on, every Ic_ column except
                    ' Ic_ConcederBrindeSomente1VezParaVeiculoNoDia is read with CBool and defaults
                    ' to False. A null option therefore reads the same as one stored as off.
                    If dr("Ic_AceitarChClienteCreditoADefinir") IsNot DBNull.Value Then
                        .IcAceitarChClienteCreditoADefinir = CBool(dr("Ic_AceitarChClienteCreditoADefinir"))
                    Else
                        .IcAceitarChClienteCreditoADefinir = False
                    End If

                    If dr("Ic_AceitarChClienteNaoAutorizado") IsNot DBNull.Value Then
                        .IcAceitarChClienteNaoAutorizado = CBool(dr("Ic_AceitarChClienteNaoAutorizado"))
                    Else
                        .IcAceitarChClienteNaoAutorizado = False
                    End If

                    If dr("Ic_AceitarChPreClienteNaoCadastrado") IsNot DBNull.Value Then
                        .IcAceitarChPreClienteNaoCadastrado = CBool(dr("Ic_AceitarChPreClienteNaoCadastrado"))
                    Else
                        .IcAceitarChPreClienteNaoCadastrado = False
                    End If

                    If dr("Ic_AceitarClienteSemCpfOuCnpj") IsNot DBNull.Value Then
                        .IcAceitarClienteSemCpfOuCnpj = CBool(dr("Ic_AceitarClienteSemCpfOuCnpj"))
                    Else
                        .IcAceitarClienteSemCpfOuCnpj = False
                    End If

                    If dr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") IsNot DBNull.Value Then
                        .IcAceitarEstoqueNegativoNoFechamentoFiscal = CBool(dr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal"))
                    Else
                        .IcAceitarEstoqueNegativoNoFechamentoFiscal = False
                    End If

                    If dr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") IsNot DBNull.Value Then
                        .IcAutoConciliarLancamentoCaixaGeralNaInclusao = CBool(dr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao"))
                    Else
                        .IcAutoConciliarLancamentoCaixaGeralNaInclusao = False
                    End If

                    If dr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") IsNot DBNull.Value Then
                        .IcAvisarQuandoBaixarAbastAntesAberCaixa = CBool(dr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa"))
                    Else
                        .IcAvisarQuandoBaixarAbastAntesAberCaixa = False
                    End If

                    ' This CInt column sits between groups of Ic_ flags. Its position does not
                    ' matter, because each column is fetched by name rather than by ordinal, so
                    ' statements here can be reordered without matching the query's column order.
                    If dr("No_ModoSangriaEmAcertoAbastecimento") IsNot DBNull.Value Then
                        .NoModoSangriaEmAcertoAbastecimento = CInt(dr("No_ModoSangriaEmAcertoAbastecimento"))
                    Else
                        .NoModoSangriaEmAcertoAbastecimento = 0
                    End If

                    If dr("No_ModoEmissaoAutomaticaAbastecimentoPendente") IsNot DBNull.Value Then
                        .NoModoEmissaoAutomaticaAbastecimentoPendente = CInt(dr("No_ModoEmissaoAutomaticaAbastecimentoPendente"))
                    Else
                        .NoModoEmissaoAutomaticaAbastecimentoPendente = 0
                    End If

                    If dr("Ic_BaixarAbastecimentosPafEcf") IsNot DBNull.Value Then
                        .IcBaixarAbastecimentosPafEcf = CBool(dr("Ic_BaixarAbastecimentosPafEcf"))
                    Else
                        .IcBaixarAbastecimentosPafEcf = False
                    End If

                    If dr("Ic_BloquearVendaQuandoEstoqueForNegativo") IsNot DBNull.Value Then
                        .IcBloquearVendaQuandoEstoqueForNegativo = CBool(dr("Ic_BloquearVendaQuandoEstoqueForNegativo"))
                    Else
                        .IcBloquearVendaQuandoEstoqueForNegativo = False
                    End If

                    If dr("Ic_BucarClienteQuandoInformarPlaca") IsNot DBNull.Value Then
                        .IcBucarClienteQuandoInformarPlaca = CBool(dr("Ic_BucarClienteQuandoInformarPlaca"))
                    Else
                        .IcBucarClienteQuandoInformarPlaca = False
                    End If

                    ' Unlike the other Ic_ columns, this one is read with CInt, so the property
                    ' holds a number. If the column is boolean, True converts to -1 and False to
                    ' 0. Null gives 0.
                    If dr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") IsNot DBNull.Value Then
                        .IcConcederBrindeSomente1VezParaVeiculoNoDia = CInt(dr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia"))
                    Else
                        .IcConcederBrindeSomente1VezParaVeiculoNoDia = 0
                    End If

                    If dr("Ic_ConfirmarAntesEmitirSegundaViaCupom") IsNot DBNull.Value Then
                        .IcConfirmarAntesEmitirSegundaViaCupom = CBool(dr("Ic_ConfirmarAntesEmitirSegundaViaCupom"))
                    Else
                        .IcConfirmarAntesEmitirSegundaViaCupom = False
                    End If

                    If dr("Ic_ConfirmarDiferencaGtEcfEmCupons") IsNot DBNull.Value Then
                        .IcConfirmarDiferencaGtEcfEmCupons = CBool(dr("Ic_ConfirmarDiferencaGtEcfEmCupons"))
                    Else
                        .IcConfirmarDiferencaGtEcfEmCupons = False
                    End If

                    If dr("Ic_ControlarAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then
                        .IcControlarAtivoPassivoEmContaGerencial = CBool(dr("Ic_ControlarAtivoPassivoEmContaGerencial"))
                    Else
                        .IcControlarAtivoPassivoEmContaGerencial = False
                    End If

                    If dr("Ic_DetalharRecebimentosFechamentoCaixa") IsNot DBNull.Value Then
                        .IcDetalharRecebimentosFechamentoCaixa = CBool(dr("Ic_DetalharRecebimentosFechamentoCaixa"))
                    Else
                        .IcDetalharRecebimentosFechamentoCaixa = False
                    End If

                    If dr("Ic_EmitirNotaFiscalComValorLiquido") IsNot DBNull.Value Then
                        .IcEmitirNotaFiscalComValorLiquido = CBool(dr("Ic_EmitirNotaFiscalComValorLiquido"))
                    Else
                        .IcEmitirNotaFiscalComValorLiquido = False
                    End If

                    If dr("Ic_EmpresaPagaComissao") IsNot DBNull.Value Then
                        .IcEmpresaPagaComissao = CBool(dr("Ic_EmpresaPagaComissao"))
                    Else
                        .IcEmpresaPagaComissao = False
                    End If

                    ' Ic_ExigidoPAFECF and No_ChecksumPAF further down are read independently, and
                    ' nothing here reconciles one with the other.
                    If dr("Ic_ExigidoPAFECF") IsNot DBNull.Value Then
                        .IcExigidoPAFECF = CBool(dr("Ic_ExigidoPAFECF"))
                    Else
                        .IcExigidoPAFECF = False
                    End If

                    ' No_RegraEmissaoVendaCaixa is a numeric mode read with CInt among Ic_ flags.
                    ' A null and a stored 0 both give 0.
                    If dr("No_RegraEmissaoVendaCaixa") IsNot DBNull.Value Then
                        .NoRegraEmissaoVendaCaixa = CInt(dr("No_RegraEmissaoVendaCaixa"))
                    Else
                        .NoRegraEmissaoVendaCaixa = 0
                    End If

                    If dr("Ic_ExigirDigitacaoContasAPagarNotaEntrada") IsNot DBNull.Value Then
                        .IcExigirDigitacaoContasAPagarNotaEntrada = CBool(dr("Ic_ExigirDigitacaoContasAPagarNotaEntrada"))
                    Else
                        .IcExigirDigitacaoContasAPagarNotaEntrada = False
                    End If

                    If dr("Ic_ExigirDigitacaoContrapartidaDespesa") IsNot DBNull.Value Then
                        .IcExigirDigitacaoContrapartidaDespesa = CBool(dr("Ic_ExigirDigitacaoContrapartidaDespesa"))
                    Else
                        .IcExigirDigitacaoContrapartidaDespesa = False
                    End If

                    If dr("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then
                        .IcExigirHodometroNaVenda = CBool(dr("Ic_ExigirHodometroNaVenda"))
                    Else
                        .IcExigirHodometroNaVenda = False
                    End If

                    If dr("Ic_ExigirInclusaoDeDespesaCompraConsumo") IsNot DBNull.Value Then
                        .IcExigirInclusaoDeDespesaCompraConsumo = CBool(dr("Ic_ExigirInclusaoDeDespesaCompraConsumo"))
                    Else
                        .IcExigirInclusaoDeDespesaCompraConsumo = False
                    End If

                    If dr("Ic_ExportaNotaConsumoPisCofins") IsNot DBNull.Value Then
                        .IcExportaNotaConsumoPisCofins = CBool(dr("Ic_ExportaNotaConsumoPisCofins"))
                    Else
                        .IcExportaNotaConsumoPisCofins = False
                    End If

                    If dr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") IsNot DBNull.Value Then
                        .IcExportarItemNfeModelo55DeFaturamentoParaSped = CBool(dr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped"))
                    Else
                        .IcExportarItemNfeModelo55DeFaturamentoParaSped = False
                    End If

                    If dr("Ic_FazerSangriaDeDinheiroPorLancamento") IsNot DBNull.Value Then
                        .IcFazerSangriaDeDinheiroPorLancamento = CBool(dr("Ic_FazerSangriaDeDinheiroPorLancamento"))
                    Else
                        .IcFazerSangriaDeDinheiroPorLancamento = False
                    End If

                    If dr("Ic_FecharCaixaAposReducaoZ") IsNot DBNull.Value Then
                        .IcFecharCaixaAposReducaoZ = CBool(dr("Ic_FecharCaixaAposReducaoZ"))
                    Else
                        .IcFecharCaixaAposReducaoZ = False
                    End If

                    If dr("Ic_ForcarEanProdutoQuandoCadastrado") IsNot DBNull.Value Then
                        .IcForcarEanProdutoQuandoCadastrado = CBool(dr("Ic_ForcarEanProdutoQuandoCadastrado"))
                    Else
                        .IcForcarEanProdutoQuandoCadastrado = False
                    End If

                    If dr("Ic_ImprimirCFComPrecoLiquido") IsNot DBNull.Value Then
                        .IcImprimirCFComPrecoLiquido = CBool(dr("Ic_ImprimirCFComPrecoLiquido"))
                    Else
                        .IcImprimirCFComPrecoLiquido = False
                    End If

                    If dr("Ic_IncluirSTNoRegistro54DoSintegra") IsNot DBNull.Value Then
                        .IcIncluirSTNoRegistro54DoSintegra = CBool(dr("Ic_IncluirSTNoRegistro54DoSintegra"))
                    Else
                        .IcIncluirSTNoRegistro54DoSintegra = False
                    End If

                    If dr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") IsNot DBNull.Value Then
                        .IcLancarInadiplenciaPerdidaNoFechamentoDiario = CBool(dr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario"))
                    Else
                        .IcLancarInadiplenciaPerdidaNoFechamentoDiario = False
                    End If

                    If dr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") IsNot DBNull.Value Then
                        .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = CBool(dr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro"))
                    Else
                        .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = False
                    End If

                    If dr("Ic_MostrarOpcaoLiberacaoBicoNoPDV") IsNot DBNull.Value Then
                        .IcMostrarOpcaoLiberacaoBicoNoPDV = CBool(dr("Ic_MostrarOpcaoLiberacaoBicoNoPDV"))
                    Else
                        .IcMostrarOpcaoLiberacaoBicoNoPDV = False
                    End If

                    If dr("Ic_MostrarVencimentoImpressaoCF") IsNot DBNull.Value Then
                        .IcMostrarVencimentoImpressaoCF = CBool(dr("Ic_MostrarVencimentoImpressaoCF"))
                    Else
                        .IcMostrarVencimentoImpressaoCF = False
                    End If

                    If dr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") IsNot DBNull.Value Then
                        .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = CBool(dr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno"))
                    Else
                        .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = False
                    End If

                    If dr("Ic_PermitidoAjustarRecebimentoPorValor") IsNot DBNull.Value Then
                        .IcPermitidoAjustarRecebimentoPorValor = CBool(dr("Ic_PermitidoAjustarRecebimentoPorValor"))
                    Else
                        .IcPermitidoAjustarRecebimentoPorValor = False
                    End If

                    If dr("Ic_PermitirAjusteEstoquePorInventario") IsNot DBNull.Value Then
                        .IcPermitirAjusteEstoquePorInventario = CBool(dr("Ic_PermitirAjusteEstoquePorInventario"))
                    Else
                        .IcPermitirAjusteEstoquePorInventario = False
                    End If

                    If dr("Ic_PermitirDataFuturaCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitirDataFuturaCaixaGeral = CBool(dr("Ic_PermitirDataFuturaCaixaGeral"))
                    Else
                        .IcPermitirDataFuturaCaixaGeral = False
                    End If

                    If dr("Ic_PermitirDescontoCF") IsNot DBNull.Value Then
                        .IcPermitirDescontoCF = CBool(dr("Ic_PermitirDescontoCF"))
                    Else
                        .IcPermitirDescontoCF = False
                    End If

                    If dr("Ic_PermitirDescontoItemCF") IsNot DBNull.Value Then
                        .IcPermitirDescontoItemCF = CBool(dr("Ic_PermitirDescontoItemCF"))
                    Else
                        .IcPermitirDescontoItemCF = False
                    End If

                    If dr("Ic_PermitirGerarSintegraSemFechamentoDiario") IsNot DBNull.Value Then
                        .IcPermitirGerarSintegraSemFechamentoDiario = CBool(dr("Ic_PermitirGerarSintegraSemFechamentoDiario"))
                    Else
                        .IcPermitirGerarSintegraSemFechamentoDiario = False
                    End If

                    If dr("Ic_PermitirLancamentoContaAPagarSemContrapartida") IsNot DBNull.Value Then
                        .IcPermitirLancamentoContaAPagarSemContrapartida = CBool(dr("Ic_PermitirLancamentoContaAPagarSemContrapartida"))
                    Else
                        .IcPermitirLancamentoContaAPagarSemContrapartida = False
                    End If

                    If dr("Ic_PermitirLancamentoManualCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitirLancamentoManualCaixaGeral = CBool(dr("Ic_PermitirLancamentoManualCaixaGeral"))
                    Else
                        .IcPermitirLancamentoManualCaixaGeral = False
                    End If

                    If dr("Ic_PermitirLancamentoManualContaBanco") IsNot DBNull.Value Then
                        .IcPermitirLancamentoManualContaBanco = CBool(dr("Ic_PermitirLancamentoManualContaBanco"))
                    Else
                        .IcPermitirLancamentoManualContaBanco = False
                    End If

                    If dr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") IsNot DBNull.Value Then
                        .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = CBool(dr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa"))
                    Else
                        .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = False
                    End If

                    If dr("Ic_PermitirTransferenciaAbastecimento") IsNot DBNull.Value Then
                        .IcPermitirTransferenciaAbastecimento = CBool(dr("Ic_PermitirTransferenciaAbastecimento"))
                    Else
                        .IcPermitirTransferenciaAbastecimento = False
                    End If

                    If dr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then
                        .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = CBool(dr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom"))
                    Else
                        .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = False
                    End If

                    ' Ic_Sincronizado is copied like the other flags. This method only reads the
                    ' row and writes nothing back to it.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("Ic_UtilizaCartaoIdentificarCliente") IsNot DBNull.Value Then
                        .IcUtilizaCartaoIdentificarCliente = CBool(dr("Ic_UtilizaCartaoIdentificarCliente"))
                    Else
                        .IcUtilizaCartaoIdentificarCliente = False
                    End If

                    If dr("Ic_UtilizaColetaDeSangria") IsNot DBNull.Value Then
                        .IcUtilizaColetaDeSangria = CBool(dr("Ic_UtilizaColetaDeSangria"))
                    Else
                        .IcUtilizaColetaDeSangria = False
                    End If

                    If dr("Ic_UtilizaTransferenciaEmbalagem") IsNot DBNull.Value Then
                        .IcUtilizaTransferenciaEmbalagem = CBool(dr("Ic_UtilizaTransferenciaEmbalagem"))
                    Else
                        .IcUtilizaTransferenciaEmbalagem = False
                    End If

                    ' This flag is loaded separately from the checksum values No_ChecksumPAF and
                    ' No_CheckSum read later, and this method makes no check between them.
                    If dr("Ic_VerificarCheckSumNoFechamento") IsNot DBNull.Value Then
                        .IcVerificarCheckSumNoFechamento = CBool(dr("Ic_VerificarCheckSumNoFechamento"))
                    Else
                        .IcVerificarCheckSumNoFechamento = False
                    End If

                    If dr("Ic_PermitirConciliacaoSeDiaFechado") IsNot DBNull.Value Then
                        .IcPermitirConciliacaoSeDiaFechado = CBool(dr("Ic_PermitirConciliacaoSeDiaFechado"))
                    Else
                        .IcPermitirConciliacaoSeDiaFechado = False
                    End If

                    If dr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") IsNot DBNull.Value Then
                        .IcPerguntarEmitirReducaoZNoFechamentoCaixa = CBool(dr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa"))
                    Else
                        .IcPerguntarEmitirReducaoZNoFechamentoCaixa = False
                    End If

                    ' Nm_MensagemBoleta is an Nm_ column but is handled like the Ds_ messages:
                    ' CStr when set, String.Empty when null.
                    If dr("Nm_MensagemBoleta") IsNot DBNull.Value Then
                        .NmMensagemBoleta = CStr(dr("Nm_MensagemBoleta"))
                    Else
                        .NmMensagemBoleta = String.Empty
                    End If

                    ' The checksum is kept as Int32. A stored value above 2147483647 raises
                    ' OverflowException.
                    If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = CInt(dr("No_ChecksumPAF"))
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If dr("No_MetodoApropriacaoCreditoPisCofins") IsNot DBNull.Value Then
                        .NoMetodoApropriacaoCreditoPisCofins = CInt(dr("No_MetodoApropriacaoCreditoPisCofins"))
                    Else
                        .NoMetodoApropriacaoCreditoPisCofins = 0
                    End If

                    If dr("No_ModoControleVendaCartao") IsNot DBNull.Value Then
                        .NoModoControleVendaCartao = CInt(dr("No_ModoControleVendaCartao"))
                    Else
                        .NoModoControleVendaCartao = 0
                    End If

                    If dr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") IsNot DBNull.Value Then
                        .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = CInt(dr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes"))
                    Else
                        .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = 0
                    End If

                    If dr("No_RegimeEscrituracao") IsNot DBNull.Value Then
                        .NoRegimeEscrituracao = CInt(dr("No_RegimeEscrituracao"))
                    Else
                        .NoRegimeEscrituracao = 0
                    End If

                    If dr("No_TipoDescontoPadraoCF") IsNot DBNull.Value Then
                        .NoTipoDescontoPadraoCF = CInt(dr("No_TipoDescontoPadraoCF"))
                    Else
                        .NoTipoDescontoPadraoCF = 0
                    End If

                    If dr("No_TipoImpressaoBoleta") IsNot DBNull.Value Then
                        .NoTipoImpressaoBoleta = CInt(dr("No_TipoImpressaoBoleta"))
                    Else
                        .NoTipoImpressaoBoleta = 0
                    End If

                    If dr("No_TipoRegistroICMS") IsNot DBNull.Value Then
                        .NoTipoRegistroICMS = CInt(dr("No_TipoRegistroICMS"))
                    Else
                        .NoTipoRegistroICMS = 0
                    End If

                    If dr("No_TipoRelatorioAnaliticoDoCaixa") IsNot DBNull.Value Then
                        .NoTipoRelatorioAnaliticoDoCaixa = CInt(dr("No_TipoRelatorioAnaliticoDoCaixa"))
                    Else
                        .NoTipoRelatorioAnaliticoDoCaixa = 0
                    End If

                    If dr("No_TipoSpedPisCofins") IsNot DBNull.Value Then
                        .NoTipoSpedPisCofins = CInt(dr("No_TipoSpedPisCofins"))
                    Else
                        .NoTipoSpedPisCofins = 0
                    End If

                    If dr("No_TipoTelaInicialDeVendas") IsNot DBNull.Value Then
                        .NoTipoTelaInicialDeVendas = CInt(dr("No_TipoTelaInicialDeVendas"))
                    Else
                        .NoTipoTelaInicialDeVendas = 0
                    End If

                    If dr("No_TipoTributacaoFederal") IsNot DBNull.Value Then
                        .NoTipoTributacaoFederal = CInt(dr("No_TipoTributacaoFederal"))
                    Else
                        .NoTipoTributacaoFederal = 0
                    End If

                    ' The last NSU is kept as Int32, so a stored value above 2147483647 raises
                    ' OverflowException and no object is returned.
                    If dr("No_UltimoNsuDeNfe") IsNot DBNull.Value Then
                        .NoUltimoNsuDeNfe = CInt(dr("No_UltimoNsuDeNfe"))
                    Else
                        .NoUltimoNsuDeNfe = 0
                    End If

                    ' Byte range applies, so only 0 to 255 is accepted.
                    If dr("Qt_BloqAutCredito") IsNot DBNull.Value Then
                        .QtBloqAutCredito = CByte(dr("Qt_BloqAutCredito"))
                    Else
                        .QtBloqAutCredito = 0
                    End If

                    If dr("Qt_CanCredito") IsNot DBNull.Value Then
                        .QtCanCredito = CByte(dr("Qt_CanCredito"))
                    Else
                        .QtCanCredito = 0
                    End If

                    ' This and the next two counts are read separately. Null gives 0 characters
                    ' for that part.
                    If dr("Qt_CaracterPesoBalanca") IsNot DBNull.Value Then
                        .QtCaracterPesoBalanca = CInt(dr("Qt_CaracterPesoBalanca"))
                    Else
                        .QtCaracterPesoBalanca = 0
                    End If

                    If dr("Qt_CaractersCodigoProdutoBalanca") IsNot DBNull.Value Then
                        ' The three Balanca character counts are independent. Nothing here checks
                        ' their sum or their sign, so a negative stored count loads as is.
                        .QtCaractersCodigoProdutoBalanca = CInt(dr("Qt_CaractersCodigoProdutoBalanca"))
                    Else
                        .QtCaractersCodigoProdutoBalanca = 0
                    End If

                    If dr("Qt_CaracterValorTotalBalanca") IsNot DBNull.Value Then
                        .QtCaracterValorTotalBalanca = CInt(dr("Qt_CaracterValorTotalBalanca"))
                    Else
                        .QtCaracterValorTotalBalanca = 0
                    End If

                    ' Qt_CarCob1 to Qt_CarCob3 use CByte like Fl_CarCob1 to Fl_CarCob3, so each of
                    ' them is limited to 0 to 255.
                    If dr("Qt_CarCob1") IsNot DBNull.Value Then
                        .QtCarCob1 = CByte(dr("Qt_CarCob1"))
                    Else
                        .QtCarCob1 = 0
                    End If

                    If dr("Qt_CarCob2") IsNot DBNull.Value Then
                        .QtCarCob2 = CByte(dr("Qt_CarCob2"))
                    Else
                        .QtCarCob2 = 0
                    End If

                    If dr("Qt_CarCob3") IsNot DBNull.Value Then
                        .QtCarCob3 = CByte(dr("Qt_CarCob3"))
                    Else
                        .QtCarCob3 = 0
                    End If

                    ' Byte caps this day count at 255, and a larger stored value ends the load.
                    If dr("Qt_DiasAtrasoPermitirLibCredito") IsNot DBNull.Value Then
                        .QtDiasAtrasoPermitirLibCredito = CByte(dr("Qt_DiasAtrasoPermitirLibCredito"))
                    Else
                        .QtDiasAtrasoPermitirLibCredito = 0
                    End If

                    ' Unlike Qt_DiasAtrasoPermitirLibCredito above, which uses CByte, this day
                    ' count and the next three use CInt. A value such as 400 is accepted here but
                    ' would overflow there.
                    If dr("Qt_DiasCompensacaoChequeLimiteCredito") IsNot DBNull.Value Then
                        .QtDiasCompensacaoChequeLimiteCredito = CInt(dr("Qt_DiasCompensacaoChequeLimiteCredito"))
                    Else
                        .QtDiasCompensacaoChequeLimiteCredito = 0
                    End If

                    If dr("Qt_DiasConCobIns") IsNot DBNull.Value Then
                        .QtDiasConCobIns = CInt(dr("Qt_DiasConCobIns"))
                    Else
                        .QtDiasConCobIns = 0
                    End If

                    If dr("Qt_DiasPermitidoAbrirCaixaAntigo") IsNot DBNull.Value Then
                        .QtDiasPermitidoAbrirCaixaAntigo = CInt(dr("Qt_DiasPermitidoAbrirCaixaAntigo"))
                    Else
                        .QtDiasPermitidoAbrirCaixaAntigo = 0
                    End If

                    If dr("Qt_DiasPermitirMovimentoAposUltimoFechamento") IsNot DBNull.Value Then
                        .QtDiasPermitirMovimentoAposUltimoFechamento = CInt(dr("Qt_DiasPermitirMovimentoAposUltimoFechamento"))
                    Else
                        .QtDiasPermitirMovimentoAposUltimoFechamento = 0
                    End If

                    ' Byte caps this day count at 255 as well.
                    If dr("Qt_DiasSemCobrarJuros") IsNot DBNull.Value Then
                        .QtDiasSemCobrarJuros = CByte(dr("Qt_DiasSemCobrarJuros"))
                    Else
                        .QtDiasSemCobrarJuros = 0
                    End If

                    ' A null limit becomes 0. This method gives 0 no special meaning such as "no
                    ' limit"; it simply stores it.
                    If dr("Qt_MaximaMostrarAbastecimentosPendentes") IsNot DBNull.Value Then
                        .QtMaximaMostrarAbastecimentosPendentes = CInt(dr("Qt_MaximaMostrarAbastecimentosPendentes"))
                    Else
                        .QtMaximaMostrarAbastecimentosPendentes = 0
                    End If

                    If dr("Qt_MaximaTransfEmbalagem") IsNot DBNull.Value Then
                        .QtMaximaTransfEmbalagem = CInt(dr("Qt_MaximaTransfEmbalagem"))
                    Else
                        .QtMaximaTransfEmbalagem = 0
                    End If

                    If dr("Qt_MaximoAbastecimentoPorCupom") IsNot DBNull.Value Then
                        .QtMaximoAbastecimentoPorCupom = CInt(dr("Qt_MaximoAbastecimentoPorCupom"))
                    Else
                        .QtMaximoAbastecimentoPorCupom = 0
                    End If

                    ' Qt_ProAdmCobranca uses CByte, matching Fl_ProAdmCobranca, which was read
                    ' earlier with CByte too.
                    If dr("Qt_ProAdmCobranca") IsNot DBNull.Value Then
                        .QtProAdmCobranca = CByte(dr("Qt_ProAdmCobranca"))
                    Else
                        .QtProAdmCobranca = 0
                    End If

                    ' The number of seconds is stored as given, with no unit change, and any Int32
                    ' value fits.
                    If dr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") IsNot DBNull.Value Then
                        .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = CInt(dr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica"))
                    Else
                        .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = 0
                    End If

                    ' Rates go through CDec, so stored fractions keep exact decimal digits: 7.6
                    ' stays 7.6 rather than a binary approximation. Null gives 0, so a missing
                    ' rate acts as a zero rate.
                    If dr("Tx_Cofins") IsNot DBNull.Value Then
                        .TxCofins = CDec(dr("Tx_Cofins"))
                    Else
                        .TxCofins = 0
                    End If

                    If dr("Tx_ComissaoPadrao") IsNot DBNull.Value Then
                        ' CDec also accepts a text column holding a number. Text that is not
                        ' numeric raises InvalidCastException and ends the load.
                        .TxComissaoPadrao = CDec(dr("Tx_ComissaoPadrao"))
                    Else
                        .TxComissaoPadrao = 0
                    End If

                    If dr("Tx_Iss") IsNot DBNull.Value Then
                        ' No scaling is applied. A stored 5 stays 5, not 0.05, so code using TxIss
                        ' receives the number exactly as stored.
                        .TxIss = CDec(dr("Tx_Iss"))
                    Else
                        .TxIss = 0
                    End If

                    ' The maximum and minimum margins are read independently, and a null in either
                    ' gives 0.
                    If dr("Tx_MargemTransferenciaEmbalagemMaxima") IsNot DBNull.Value Then
                        .TxMargemTransferenciaEmbalagemMaxima = CDec(dr("Tx_MargemTransferenciaEmbalagemMaxima"))
                    Else
                        .TxMargemTransferenciaEmbalagemMaxima = 0
                    End If

                    If dr("Tx_MargemTransferenciaEmbalagemMinima") IsNot DBNull.Value Then
                        ' Nothing here checks that the minimum does not exceed the maximum. A row
                        ' holding 10 as the minimum and 5 as the maximum loads as is.
                        .TxMargemTransferenciaEmbalagemMinima = CDec(dr("Tx_MargemTransferenciaEmbalagemMinima"))
                    Else
                        .TxMargemTransferenciaEmbalagemMinima = 0
                    End If

                    If dr("Tx_MaxPerdaSobra") IsNot DBNull.Value Then
                        .TxMaxPerdaSobra = CDec(dr("Tx_MaxPerdaSobra"))
                    Else
                        .TxMaxPerdaSobra = 0
                    End If

                    If dr("Tx_Mora") IsNot DBNull.Value Then
                        .TxMora = CDec(dr("Tx_Mora"))
                    Else
                        .TxMora = 0
                    End If

                    If dr("Tx_Pis") IsNot DBNull.Value Then
                        .TxPis = CDec(dr("Tx_Pis"))
                    Else
                        .TxPis = 0
                    End If

                    ' Money values go through CDec for exact decimal amounts. Null gives 0.
                    If dr("Vl_ChequeMaior") IsNot DBNull.Value Then
                        .VlChequeMaior = CDec(dr("Vl_ChequeMaior"))
                    Else
                        .VlChequeMaior = 0
                    End If

                    If dr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") IsNot DBNull.Value Then
                        ' This threshold and Vl_DespesaBoleta below are read separately. This
                        ' method stores both and applies neither to any amount.
                        .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = CDec(dr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta"))
                    Else
                        .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = 0
                    End If

                    If dr("Vl_DespesaBoleta") IsNot DBNull.Value Then
                        .VlDespesaBoleta = CDec(dr("Vl_DespesaBoleta"))
                    Else
                        .VlDespesaBoleta = 0
                    End If

                    If dr("Vl_PadraoLimiteCreditoCliente") IsNot DBNull.Value Then
                        .VlPadraoLimiteCreditoCliente = CDec(dr("Vl_PadraoLimiteCreditoCliente"))
                    Else
                        .VlPadraoLimiteCreditoCliente = 0
                    End If

                    If dr("Ic_UtilizaFluxoDeCaixa") IsNot DBNull.Value Then
                        ' These two flags come after the money values but are read the same way as
                        ' the earlier Ic_ flags, with CBool and a False default.
                        .IcUtilizaFluxoDeCaixa = CBool(dr("Ic_UtilizaFluxoDeCaixa"))
                    Else
                        .IcUtilizaFluxoDeCaixa = False
                    End If

                    If dr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") IsNot DBNull.Value Then
                        .IcValidarFechamentoCartaoComCaixasNoFechamento = CBool(dr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento"))
                    Else
                        .IcValidarFechamentoCartaoComCaixasNoFechamento = False
                    End If

                    If dr("No_ModoMostrarPendenciaNoAcertoAbastecimento") IsNot DBNull.Value Then
                        .NoModoMostrarPendenciaNoAcertoAbastecimento = CInt(dr("No_ModoMostrarPendenciaNoAcertoAbastecimento"))
                    Else
                        .NoModoMostrarPendenciaNoAcertoAbastecimento = 0
                    End If

#Region "CAMPOS EXCLUSIVOS POSTGRES"

                    ' The columns in this region must still be present in the result set returned
                    ' by _obter. They are looked up by name like the rest.
                    If dr("Ds_RNTRC") IsNot DBNull.Value Then
                        ' Ds_RNTRC is read as text, keeping any leading zeros or letters exactly
                        ' as stored.
                        .DsRNTRC = CStr(dr("Ds_RNTRC"))
                    Else
                        .DsRNTRC = String.Empty
                    End If

                    If dr("Cd_CgcCpf") IsNot DBNull.Value Then
                        ' Cd_CgcCpf is held as text, so a document number with leading zeros or
                        ' punctuation keeps them. A CInt read would lose the zeros and overflow on
                        ' numbers longer than Int32 allows.
                        .CdCgcCpf = CStr(dr("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If dr("Nm_Fantasia") IsNot DBNull.Value Then
                        ' Nm_Fantasia and Nm_Pessoa fill separate properties. A null in one gives
                        ' String.Empty for that one alone, so neither falls back to the other.
                        .NmFantasia = CStr(dr("Nm_Fantasia"))
                    Else
                        .NmFantasia = String.Empty
                    End If

                    If dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(dr("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                    ' The flags in this region use CBool like most Ic_ columns above, so a null
                    ' reads as False here as well.
                    If dr("Ic_PermitirAlterarNotaFaturamento") IsNot DBNull.Value Then
                        .IcPermitirAlterarNotaFaturamento = CBool(dr("Ic_PermitirAlterarNotaFaturamento"))
                    Else
                        .IcPermitirAlterarNotaFaturamento = False
                    End If

                    If dr("Ic_PermitirSomenteCaixaSequencial1") IsNot DBNull.Value Then
                        .IcPermitirSomenteCaixaSequencial1 = CBool(dr("Ic_PermitirSomenteCaixaSequencial1"))
                    Else
                        .IcPermitirSomenteCaixaSequencial1 = False
                    End If

                    If dr("Ic_ExportarNotaDeEntradaSemCredito") IsNot DBNull.Value Then
                        .IcExportarNotaDeEntradaSemCredito = CBool(dr("Ic_ExportarNotaDeEntradaSemCredito"))
                    Else
                        .IcExportarNotaDeEntradaSemCredito = False
                    End If

                    If dr("Ic_PermitirCupomAcertadoParaClienteBloqueado") IsNot DBNull.Value Then
                        .IcPermitirCupomAcertadoParaClienteBloqueado = CBool(dr("Ic_PermitirCupomAcertadoParaClienteBloqueado"))
                    Else
                        .IcPermitirCupomAcertadoParaClienteBloqueado = False
                    End If

                    If dr("Cd_IEstRg") IsNot DBNull.Value Then
                        ' Cd_IEstRg is text like Cd_CgcCpf, so its stored characters are kept
                        ' unchanged.
                        .CdIEstRg = CStr(dr("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If dr("Nm_EMail") IsNot DBNull.Value Then
                        ' Nm_EMail is copied as stored, and no format check is made here.
                        .NmEMail = CStr(dr("Nm_EMail"))
                    Else
                        .NmEMail = String.Empty
                    End If

                    If dr("Cd_TipoApuracaoPisCofins") IsNot DBNull.Value Then
                        ' Cd_TipoApuracaoPisCofins is an integer code, unlike the text Cd_ columns
                        ' earlier in this region.
                        .CdTipoApuracaoPisCofins = CInt(dr("Cd_TipoApuracaoPisCofins"))
                    Else
                        .CdTipoApuracaoPisCofins = 0
                    End If

                    If dr("Ds_SerieCertificadoNfe") IsNot DBNull.Value Then
                        ' Ds_SerieCertificadoNfe is kept as the stored string. CStr does not trim
                        ' it or change its case.
                        .DsSerieCertificadoNfe = CStr(dr("Ds_SerieCertificadoNfe"))
                    Else
                        .DsSerieCertificadoNfe = String.Empty
                    End If

                    ' This Fl_ column goes through CBool, while the other Fl_ columns go through
                    ' CByte, so its property is a Boolean. Any nonzero number becomes True, and
                    ' null becomes False.
                    If dr("Fl_ControlarLimiteCreditoVendaCheque") IsNot DBNull.Value Then
                        .FlControlarLimiteCreditoVendaCheque = CBool(dr("Fl_ControlarLimiteCreditoVendaCheque"))
                    Else
                        .FlControlarLimiteCreditoVendaCheque = False
                    End If

                    If dr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") IsNot DBNull.Value Then
                        ' This count is read apart from Qt_MaximoAbastecimentoPorCupom earlier,
                        ' and the two are not compared here.
                        .QtAbastecimentoPorCupomEmEmissaoAutomatica = CInt(dr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica"))
                    Else
                        .QtAbastecimentoPorCupomEmEmissaoAutomatica = 0
                    End If

                    If dr("No_ModoAjusteKardexComLmc") IsNot DBNull.Value Then
                        .NoModoAjusteKardexComLmc = CInt(dr("No_ModoAjusteKardexComLmc"))
                    Else
                        .NoModoAjusteKardexComLmc = 0
                    End If

                    If dr("Ic_PermitirIncluirChequeTrocoNoTroco") IsNot DBNull.Value Then
                        .IcPermitirIncluirChequeTrocoNoTroco = CBool(dr("Ic_PermitirIncluirChequeTrocoNoTroco"))
                    Else
                        .IcPermitirIncluirChequeTrocoNoTroco = False
                    End If

                    If dr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") IsNot DBNull.Value Then
                        .IcExigirDataAbastecimentoIgualDataDoCaixa = CBool(dr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa"))
                    Else
                        .IcExigirDataAbastecimentoIgualDataDoCaixa = False
                    End If

                    If dr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") IsNot DBNull.Value Then
                        .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = CBool(dr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral"))
                    Else
                        .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = False
                    End If

                    If dr("Ic_VendeCombustiveis") IsNot DBNull.Value Then
                        ' No column in this method is loaded depending on this flag or on any
                        ' other value already read. Every column is fetched whatever the earlier
                        ' properties hold.
                        .IcVendeCombustiveis = CBool(dr("Ic_VendeCombustiveis"))
                    Else
                        .IcVendeCombustiveis = False
                    End If

                    If dr("No_ModoCalcularAcumuloVeiculo") IsNot DBNull.Value Then
                        .NoModoCalcularAcumuloVeiculo = CInt(dr("No_ModoCalcularAcumuloVeiculo"))
                    Else
                        .NoModoCalcularAcumuloVeiculo = 0
                    End If

#End Region

                    ' dr.Item is the same lookup by name as dr(...), so these columns follow the
                    ' same null rule.
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CInt(dr.Item("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    ' No_BDFezAtualizacao is read separately from No_Atualizacao just above, and
                    ' this method does not compare them.
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = 0
                    End If
                    ' No_CheckSum is a different column from No_ChecksumPAF read earlier, and it
                    ' fills its own property, NoCheckSum.
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            ' The Catch adds no handling of its own. The caller receives the same exception
            ' object, and the Finally below still runs before it leaves the method.
            Throw ex
        Finally
            ' The connection is closed before the reader. If FecharConexao raises, the dr.Close
            ' line below does not run, and that new exception replaces any exception already
            ' leaving the method.
            BDados.FecharConexao()
            ' dr is still Nothing when opening the connection, the permission check or _obter
            ' fails. This test keeps the Finally from raising a NullReferenceException on top of
            ' the original error.
            If dr IsNot Nothing Then dr.Close()
        End Try

        ' Nothing when no row was read. Otherwise the object has every property set from the row
        ' or its default.
        Return EmpresaUsuariaR
    End Function

End Class
