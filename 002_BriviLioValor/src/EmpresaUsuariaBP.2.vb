' Loads the stored settings and identification data of user companies into EmpresaUsuariaBO
' objects, one object per row returned by the data layer. Consultar gets its DAL from
' FabricaDeDados and opens the BDados connection held by the class. It checks the "Consultar"
' permission through _acessoPermitido and only then asks the DAL's _consultar for a DbDataReader.
' Every column of the current row is copied into a matching property, with a fixed neutral value
' standing in for NULL. BDados goes both to the DAL and to each new object, so the query and the
' objects built from its rows share one connection, which the Finally block closes whatever the
' outcome.
Imports BriviLio.Valor.ACBr
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class EmpresaUsuariaBP

    ''' <summary>
    ''' Reads the settings of the user companies and returns one EmpresaUsuariaBO per row the DAL
    ''' returns. CdPessoaUsuaria is passed to the DAL unchanged; 0 is the value used when the caller
    ''' omits it. When no row comes back, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of EmpresaUsuariaBO)

        ' The DAL is typed by the IEmpresaUsuariaDAL interface and supplied by FabricaDeDados, so
        ' the factory decides which concrete data class runs. This method relies only on
        ' _consultar accepting the open BDados and the company code and returning a reader. The
        ' loop calls Read before touching any column, which fits a DbDataReader that starts before
        ' its first row.
        Dim dal As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        ' Starts as Nothing so that the Finally block can tell whether a reader was ever obtained.
        ' If the connection, the permission check or the query fails first, there is no reader to
        ' close.
        Dim dr As DbDataReader = Nothing
        ' Created before the Try so that the Return after End Try can reach it. Rows are appended
        ' only inside the loop, so a reader with no rows leaves it with Count 0, and that empty
        ' list is what the caller receives.
        Dim listaDeRetorno As New List(Of EmpresaUsuariaBO)
        ' Everything that can fail sits inside this Try, from opening the connection through the
        ' last column conversion. The Finally below therefore runs for each of those failures as
        ' well as on normal completion.
        Try
            ' The connection is opened before the permission check and before the query, and it
            ' stays open while the rows are mapped.
            BDados.AbrirConexao()

            ' The permission check runs before any query, so a user without the "Consultar" right
            ' gets ErroGenericoException and no rows are read. Because the connection is already
            ' open at this point, the Finally block still closes it after the throw.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The filtering by CdPessoaUsuaria happens in the DAL; this method maps whatever rows
            ' come back.
            dr = dal._consultar(BDados, CdPessoaUsuaria)

            ' Each Read moves to the next row. The list keeps the row order of the reader, and
            ' duplicate rows produce duplicate entries.
            Do While dr.Read

                ' A new EmpresaUsuariaBO is created on every pass of the loop, so each list entry
                ' is a separate instance. Changing one returned object does not affect another,
                ' even when two rows held identical values.
                Dim bo As EmpresaUsuariaBO

                ' Each object is built with the same BDados this method opened and will close in
                ' Finally.
                bo = New EmpresaUsuariaBO(BDados)

                ' Inside the With block every leading dot refers to bo. Columns are found by name,
                ' not by position, so the order of columns in the DAL's SELECT does not matter.
                ' The order of these assignments does not matter either, because none of them
                ' reads a value set by another. Each column is looked up twice, once for the
                ' DBNull test and once for the value, and both lookups read the same current row.
                With bo

                    ' Every column follows the same pattern: a DBNull becomes the type's neutral
                    ' value (empty string, 0, False, Decimal.Zero or Date.MinValue), so after
                    ' loading, a NULL in the database cannot be told apart from a stored zero,
                    ' empty text or False. The value is read through dr(name) as Object and
                    ' converted implicitly on assignment. A stored value that does not fit the
                    ' property's type throws and aborts the whole load. A column name that is
                    ' missing from the result set makes the reader throw, so the DAL query must
                    ' return every column named here.
                    If dr("Cd_AtividadeEconomica") IsNot DBNull.Value Then .CdAtividadeEconomica = dr("Cd_AtividadeEconomica") Else .CdAtividadeEconomica = String.Empty
                    ' When the column is not NULL, dr(...) yields an Object that boxes whatever
                    ' type the provider reports, and the assignment converts it to the property's
                    ' type at run time. This late conversion is what lets one pattern serve text,
                    ' integer, byte, boolean, decimal and date columns alike.
                    If dr("Cd_BancoEmissaoBoleta") IsNot DBNull.Value Then .CdBancoEmissaoBoleta = dr("Cd_BancoEmissaoBoleta") Else .CdBancoEmissaoBoleta = CInt(0)
                    ' Cd_ContaContAcreFatura, Cd_ContaContDesFatura and Cd_ContaContJurosRecebidos
                    ' are read independently of each other. Nothing here checks that they differ
                    ' or that the referenced accounts exist, so any such rule has to live in the
                    ' code that saves or uses them.
                    If dr("Cd_ContaContAcreFatura") IsNot DBNull.Value Then .CdContaContAcreFatura = dr("Cd_ContaContAcreFatura") Else .CdContaContAcreFatura = CInt(0)
                    If dr("Cd_ContaContDesFatura") IsNot DBNull.Value Then .CdContaContDesFatura = dr("Cd_ContaContDesFatura") Else .CdContaContDesFatura = CInt(0)
                    If dr("Cd_ContaContJurosRecebidos") IsNot DBNull.Value Then .CdContaContJurosRecebidos = dr("Cd_ContaContJurosRecebidos") Else .CdContaContJurosRecebidos = CInt(0)
                    ' Cd_ContaGerencialEstoque takes String.Empty as its NULL value, while
                    ' Cd_ContaGerencialInadiplencia and Cd_ContaGerencialTaxaVendaComCartao take
                    ' CInt(0). Code that compares or copies between these properties has to allow
                    ' for one being text and the others numeric.
                    If dr("Cd_ContaGerencialEstoque") IsNot DBNull.Value Then .CdContaGerencialEstoque = dr("Cd_ContaGerencialEstoque") Else .CdContaGerencialEstoque = String.Empty
                    If dr("Cd_ContaGerencialInadiplencia") IsNot DBNull.Value Then .CdContaGerencialInadiplencia = dr("Cd_ContaGerencialInadiplencia") Else .CdContaGerencialInadiplencia = CInt(0)
                    If dr("Cd_ContaGerencialTaxaVendaComCartao") IsNot DBNull.Value Then .CdContaGerencialTaxaVendaComCartao = dr("Cd_ContaGerencialTaxaVendaComCartao") Else .CdContaGerencialTaxaVendaComCartao = CInt(0)
                    If dr("Cd_ContaPerdaEvaporacao") IsNot DBNull.Value Then .CdContaPerdaEvaporacao = dr("Cd_ContaPerdaEvaporacao") Else .CdContaPerdaEvaporacao = CInt(0)
                    ' Cd_Crc is read as text, so leading zeros, dots or dashes stored in the
                    ' column reach the property exactly as stored. Nothing on this line trims or
                    ' reformats the value.
                    If dr("Cd_Crc") IsNot DBNull.Value Then .CdCrc = dr("Cd_Crc") Else .CdCrc = String.Empty
                    ' Cd_FornecedorContador and Cd_FornecedorEscritorioContabilidade are two
                    ' separate integer references. A NULL in either becomes 0, and nothing here
                    ' checks that a code points to an existing record.
                    If dr("Cd_FornecedorContador") IsNot DBNull.Value Then .CdFornecedorContador = dr("Cd_FornecedorContador") Else .CdFornecedorContador = CInt(0)
                    If dr("Cd_FornecedorEscritorioContabilidade") IsNot DBNull.Value Then .CdFornecedorEscritorioContabilidade = dr("Cd_FornecedorEscritorioContabilidade") Else .CdFornecedorEscritorioContabilidade = CInt(0)
                    ' Cd_GrupoClientePadrao is copied as stored. A caller that uses it to pick a
                    ' group has to handle the 0 that a NULL produces.
                    If dr("Cd_GrupoClientePadrao") IsNot DBNull.Value Then .CdGrupoClientePadrao = dr("Cd_GrupoClientePadrao") Else .CdGrupoClientePadrao = CInt(0)
                    ' The row's own Cd_PessoaUsuaria is copied onto the object, which is how a
                    ' caller that passed 0 can tell the returned companies apart. The argument
                    ' given to Consultar is never written to any object.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = CInt(0)
                    ' The No_ columns hold numeric option codes. A NULL reads as 0, so 0 is the
                    ' value callers see for "not chosen".
                    If dr("No_OpcaoTributacaoReceitaFederal") IsNot DBNull.Value Then .NoOpcaoTributacaoReceitaFederal = dr("No_OpcaoTributacaoReceitaFederal") Else .NoOpcaoTributacaoReceitaFederal = CInt(0)
                    ' The CartaFrete, Vale and VendaCartao variants of
                    ' Cd_TipoContaAReceberFaturamento are three independent columns, each with an
                    ' Integer 0 for NULL. All three may hold the same code, and nothing here
                    ' prevents that.
                    If dr("Cd_TipoContaAReceberFaturamentoCartaFrete") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoCartaFrete = dr("Cd_TipoContaAReceberFaturamentoCartaFrete") Else .CdTipoContaAReceberFaturamentoCartaFrete = CInt(0)
                    If dr("Cd_TipoContaAReceberFaturamentoVale") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoVale = dr("Cd_TipoContaAReceberFaturamentoVale") Else .CdTipoContaAReceberFaturamentoVale = CInt(0)
                    If dr("Cd_TipoContaAReceberFaturamentoVendaCartao") IsNot DBNull.Value Then .CdTipoContaAReceberFaturamentoVendaCartao = dr("Cd_TipoContaAReceberFaturamentoVendaCartao") Else .CdTipoContaAReceberFaturamentoVendaCartao = CInt(0)
                    ' Some codes and flags take a Byte default (CByte(0)) and others an Integer
                    ' default (CInt(0)). The literal's type follows the property it is assigned
                    ' to, so changing a property's type means checking its default here too.
                    If dr("Cd_TipoLanCCBancariaDeposito") IsNot DBNull.Value Then .CdTipoLanCCBancariaDeposito = dr("Cd_TipoLanCCBancariaDeposito") Else .CdTipoLanCCBancariaDeposito = CByte(0)
                    ' If CdTipoNfFaturamento is a Byte property, a stored code such as 300 lies
                    ' outside the 0 to 255 range. The conversion then throws OverflowException,
                    ' which reaches the Catch below and ends the whole load, not just this row.
                    If dr("Cd_TipoNfFaturamento") IsNot DBNull.Value Then .CdTipoNfFaturamento = dr("Cd_TipoNfFaturamento") Else .CdTipoNfFaturamento = CByte(0)
                    ' Cd_TipoRecebimentoChequeTroco sits next to Byte-defaulted Cd_Tipo columns
                    ' but takes CInt(0). When changing its type, the default here has to be
                    ' checked as well.
                    If dr("Cd_TipoRecebimentoChequeTroco") IsNot DBNull.Value Then .CdTipoRecebimentoChequeTroco = dr("Cd_TipoRecebimentoChequeTroco") Else .CdTipoRecebimentoChequeTroco = CInt(0)
                    ' Ds_MensagemFatura is copied with its spacing and line breaks as stored. No
                    ' length check is made here, so the text's full length comes through to the
                    ' property.
                    If dr("Ds_MensagemFatura") IsNot DBNull.Value Then .DsMensagemFatura = dr("Ds_MensagemFatura") Else .DsMensagemFatura = String.Empty
                    ' Ds_MensagemPDV follows the same text rule as the invoice message above. The
                    ' two messages are independent, and one may be filled while the other is
                    ' empty.
                    If dr("Ds_MensagemPDV") IsNot DBNull.Value Then .DsMensagemPDV = dr("Ds_MensagemPDV") Else .DsMensagemPDV = String.Empty
                    If dr("Ds_ObservacaoChequeEmitido") IsNot DBNull.Value Then .DsObservacaoChequeEmitido = dr("Ds_ObservacaoChequeEmitido") Else .DsObservacaoChequeEmitido = String.Empty
                    ' Ds_PerfilSped is kept as text. No check here limits it to a fixed set of
                    ' values, so whatever the column holds reaches the property.
                    If dr("Ds_PerfilSped") IsNot DBNull.Value Then .DsPerfilSped = dr("Ds_PerfilSped") Else .DsPerfilSped = String.Empty
                    ' Ds_ReceitaPadraoCofinsM605 and Ds_ReceitaPadraoPisM205 are read as two
                    ' independent strings. A row can hold one and leave the other NULL, which
                    ' gives one filled property and one empty one.
                    If dr("Ds_ReceitaPadraoCofinsM605") IsNot DBNull.Value Then .DsReceitaPadraoCofinsM605 = dr("Ds_ReceitaPadraoCofinsM605") Else .DsReceitaPadraoCofinsM605 = String.Empty
                    If dr("Ds_ReceitaPadraoPisM205") IsNot DBNull.Value Then .DsReceitaPadraoPisM205 = dr("Ds_ReceitaPadraoPisM205") Else .DsReceitaPadraoPisM205 = String.Empty
                    ' Ds_TextoFinalCF and Ds_TituloColunaResumoRecebimentosCaixa are plain text
                    ' copies. An empty result here means either NULL or an empty stored string.
                    If dr("Ds_TextoFinalCF") IsNot DBNull.Value Then .DsTextoFinalCF = dr("Ds_TextoFinalCF") Else .DsTextoFinalCF = String.Empty
                    If dr("Ds_TituloColunaResumoRecebimentosCaixa") IsNot DBNull.Value Then .DsTituloColunaResumoRecebimentosCaixa = dr("Ds_TituloColunaResumoRecebimentosCaixa") Else .DsTituloColunaResumoRecebimentosCaixa = String.Empty
                    ' Date.MinValue stands for "never set". It compares earlier than any real
                    ' date, so a company with a NULL Dt_UltimoFechamento looks as if every date
                    ' falls after its last closing.
                    If dr("Dt_InicialContEstoque") IsNot DBNull.Value Then .DtInicialContEstoque = dr("Dt_InicialContEstoque") Else .DtInicialContEstoque = Date.MinValue
                    ' The date columns keep whatever time of day was stored, because nothing here
                    ' truncates them to the date part. A caller comparing them with Date.Today may
                    ' therefore get a different result than a comparison on the date alone would
                    ' give.
                    If dr("Dt_InicioControleAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then .DtInicioControleAtivoPassivoEmContaGerencial = dr("Dt_InicioControleAtivoPassivoEmContaGerencial") Else .DtInicioControleAtivoPassivoEmContaGerencial = Date.MinValue
                    ' With the Date.MinValue default, the span from Dt_UltimaRotinaDiaria to today
                    ' is huge: (Date.Today - Date.MinValue).TotalDays is more than 700,000. Any
                    ' "days since last run" computed from a NULL column therefore comes out very
                    ' large rather than zero.
                    If dr("Dt_UltimaRotinaDiaria") IsNot DBNull.Value Then .DtUltimaRotinaDiaria = dr("Dt_UltimaRotinaDiaria") Else .DtUltimaRotinaDiaria = Date.MinValue
                    If dr("Dt_UltimoFechamento") IsNot DBNull.Value Then .DtUltimoFechamento = dr("Dt_UltimoFechamento") Else .DtUltimoFechamento = Date.MinValue
                    ' Dt_UltimoFechamentoFiscal is read independently of Dt_UltimoFechamento.
                    ' Either may be NULL, and nothing here checks which of the two is later.
                    If dr("Dt_UltimoFechamentoFiscal") IsNot DBNull.Value Then .DtUltimoFechamentoFiscal = dr("Dt_UltimoFechamentoFiscal") Else .DtUltimoFechamentoFiscal = Date.MinValue
                    ' Dt_UltimoVerificacaoAbastecimentoRemanescente follows the same Date.MinValue
                    ' rule as the other dates in this group.
                    If dr("Dt_UltimoVerificacaoAbastecimentoRemanescente") IsNot DBNull.Value Then .DtUltimoVerificacaoAbastecimentoRemanescente = dr("Dt_UltimoVerificacaoAbastecimentoRemanescente") Else .DtUltimoVerificacaoAbastecimentoRemanescente = Date.MinValue
                    ' The Fl_ columns here default to a Byte zero. Fl_EmitirNfServicosDeCupom,
                    ' Fl_ImpNfFechamento and Fl_ControlarLimiteCreditoVendaCheque default to False
                    ' instead.
                    If dr("Fl_BloqAutCredito") IsNot DBNull.Value Then .FlBloqAutCredito = dr("Fl_BloqAutCredito") Else .FlBloqAutCredito = CByte(0)
                    ' Fl_CanCredito shares its suffix with Qt_CanCredito further down, as
                    ' Fl_BloqAutCredito does with Qt_BloqAutCredito. Each member of such a pair is
                    ' read on its own, so a flag of 0 can arrive together with a non-zero
                    ' quantity.
                    If dr("Fl_CanCredito") IsNot DBNull.Value Then .FlCanCredito = dr("Fl_CanCredito") Else .FlCanCredito = CByte(0)
                    ' Fl_CarCob1 to Fl_CarCob3 share their suffixes with Qt_CarCob1 to Qt_CarCob3,
                    ' which are read later. All six use a Byte zero for NULL, and no link between
                    ' a flag and its quantity is enforced here.
                    If dr("Fl_CarCob1") IsNot DBNull.Value Then .FlCarCob1 = dr("Fl_CarCob1") Else .FlCarCob1 = CByte(0)
                    If dr("Fl_CarCob2") IsNot DBNull.Value Then .FlCarCob2 = dr("Fl_CarCob2") Else .FlCarCob2 = CByte(0)
                    If dr("Fl_CarCob3") IsNot DBNull.Value Then .FlCarCob3 = dr("Fl_CarCob3") Else .FlCarCob3 = CByte(0)
                    ' This line and the next default to False, not a Byte zero like their Fl_
                    ' neighbours. If one of these properties changes type, its default here has to
                    ' change with it.
                    If dr("Fl_EmitirNfServicosDeCupom") IsNot DBNull.Value Then .FlEmitirNfServicosDeCupom = dr("Fl_EmitirNfServicosDeCupom") Else .FlEmitirNfServicosDeCupom = False
                    If dr("Fl_ImpNfFechamento") IsNot DBNull.Value Then .FlImpNfFechamento = dr("Fl_ImpNfFechamento") Else .FlImpNfFechamento = False
                    ' Fl_ProAdmCobranca shares its suffix with Qt_ProAdmCobranca below. Both
                    ' default to a Byte zero and are read independently.
                    If dr("Fl_ProAdmCobranca") IsNot DBNull.Value Then .FlProAdmCobranca = dr("Fl_ProAdmCobranca") Else .FlProAdmCobranca = CByte(0)
                    ' Fl_SempreConsultarCheque is the last of the Byte-defaulted Fl_ columns in
                    ' this run.
                    If dr("Fl_SempreConsultarCheque") IsNot DBNull.Value Then .FlSempreConsultarCheque = dr("Fl_SempreConsultarCheque") Else .FlSempreConsultarCheque = CByte(0)
                    ' For the Ic_ options a NULL column reads as False, so an option never stored
                    ' in the database behaves as switched off.
                    If dr("Ic_AceitarChClienteCreditoADefinir") IsNot DBNull.Value Then .IcAceitarChClienteCreditoADefinir = dr("Ic_AceitarChClienteCreditoADefinir") Else .IcAceitarChClienteCreditoADefinir = False
                    ' The Ic_AceitarCh options are three separate switches. Each defaults to False
                    ' on its own, so a row may enable any combination of them.
                    If dr("Ic_AceitarChClienteNaoAutorizado") IsNot DBNull.Value Then .IcAceitarChClienteNaoAutorizado = dr("Ic_AceitarChClienteNaoAutorizado") Else .IcAceitarChClienteNaoAutorizado = False
                    If dr("Ic_AceitarChPreClienteNaoCadastrado") IsNot DBNull.Value Then .IcAceitarChPreClienteNaoCadastrado = dr("Ic_AceitarChPreClienteNaoCadastrado") Else .IcAceitarChPreClienteNaoCadastrado = False
                    If dr("Ic_AceitarClienteSemCpfOuCnpj") IsNot DBNull.Value Then .IcAceitarClienteSemCpfOuCnpj = dr("Ic_AceitarClienteSemCpfOuCnpj") Else .IcAceitarClienteSemCpfOuCnpj = False
                    ' Ic_AceitarEstoqueNegativoNoFechamentoFiscal is read independently of
                    ' Ic_BloquearVendaQuandoEstoqueForNegativo. The two can be set in any
                    ' combination, and nothing here checks that they are consistent.
                    If dr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") IsNot DBNull.Value Then .IcAceitarEstoqueNegativoNoFechamentoFiscal = dr("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") Else .IcAceitarEstoqueNegativoNoFechamentoFiscal = False
                    If dr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") IsNot DBNull.Value Then .IcAutoConciliarLancamentoCaixaGeralNaInclusao = dr("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") Else .IcAutoConciliarLancamentoCaixaGeralNaInclusao = False
                    If dr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") IsNot DBNull.Value Then .IcAvisarQuandoBaixarAbastAntesAberCaixa = dr("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") Else .IcAvisarQuandoBaixarAbastAntesAberCaixa = False
                    ' No_ModoSangriaEmAcertoAbastecimento and the next line are numeric modes
                    ' placed among the Ic_ options. Their NULL value is therefore CInt(0), not
                    ' False.
                    If dr("No_ModoSangriaEmAcertoAbastecimento") IsNot DBNull.Value Then .NoModoSangriaEmAcertoAbastecimento = dr("No_ModoSangriaEmAcertoAbastecimento") Else .NoModoSangriaEmAcertoAbastecimento = CInt(0)
                    If dr("No_ModoEmissaoAutomaticaAbastecimentoPendente") IsNot DBNull.Value Then .NoModoEmissaoAutomaticaAbastecimentoPendente = dr("No_ModoEmissaoAutomaticaAbastecimentoPendente") Else .NoModoEmissaoAutomaticaAbastecimentoPendente = CInt(0)
                    If dr("Ic_BaixarAbastecimentosPafEcf") IsNot DBNull.Value Then .IcBaixarAbastecimentosPafEcf = dr("Ic_BaixarAbastecimentosPafEcf") Else .IcBaixarAbastecimentosPafEcf = False
                    ' Ic_BloquearVendaQuandoEstoqueForNegativo defaults to False like the other
                    ' Ic_ options around it.
                    If dr("Ic_BloquearVendaQuandoEstoqueForNegativo") IsNot DBNull.Value Then .IcBloquearVendaQuandoEstoqueForNegativo = dr("Ic_BloquearVendaQuandoEstoqueForNegativo") Else .IcBloquearVendaQuandoEstoqueForNegativo = False
                    If dr("Ic_BucarClienteQuandoInformarPlaca") IsNot DBNull.Value Then .IcBucarClienteQuandoInformarPlaca = dr("Ic_BucarClienteQuandoInformarPlaca") Else .IcBucarClienteQuandoInformarPlaca = False
                    ' Ic_ConcederBrindeSomente1VezParaVeiculoNoDia takes CInt(0), unlike the False
                    ' used by the Ic_ columns around it. The property's own type decides how that
                    ' zero is stored, and a Boolean property would receive False.
                    If dr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") IsNot DBNull.Value Then .IcConcederBrindeSomente1VezParaVeiculoNoDia = dr("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") Else .IcConcederBrindeSomente1VezParaVeiculoNoDia = CInt(0)
                    If dr("Ic_ConfirmarAntesEmitirSegundaViaCupom") IsNot DBNull.Value Then .IcConfirmarAntesEmitirSegundaViaCupom = dr("Ic_ConfirmarAntesEmitirSegundaViaCupom") Else .IcConfirmarAntesEmitirSegundaViaCupom = False
                    If dr("Ic_ConfirmarDiferencaGtEcfEmCupons") IsNot DBNull.Value Then .IcConfirmarDiferencaGtEcfEmCupons = dr("Ic_ConfirmarDiferencaGtEcfEmCupons") Else .IcConfirmarDiferencaGtEcfEmCupons = False
                    ' Ic_ControlarAtivoPassivoEmContaGerencial is loaded separately from
                    ' Dt_InicioControleAtivoPassivoEmContaGerencial above. A row may enable the
                    ' option while its start date reads Date.MinValue.
                    If dr("Ic_ControlarAtivoPassivoEmContaGerencial") IsNot DBNull.Value Then .IcControlarAtivoPassivoEmContaGerencial = dr("Ic_ControlarAtivoPassivoEmContaGerencial") Else .IcControlarAtivoPassivoEmContaGerencial = False
                    If dr("Ic_DetalharRecebimentosFechamentoCaixa") IsNot DBNull.Value Then .IcDetalharRecebimentosFechamentoCaixa = dr("Ic_DetalharRecebimentosFechamentoCaixa") Else .IcDetalharRecebimentosFechamentoCaixa = False
                    If dr("Ic_EmitirNotaFiscalComValorLiquido") IsNot DBNull.Value Then .IcEmitirNotaFiscalComValorLiquido = dr("Ic_EmitirNotaFiscalComValorLiquido") Else .IcEmitirNotaFiscalComValorLiquido = False
                    If dr("Ic_EmpresaPagaComissao") IsNot DBNull.Value Then .IcEmpresaPagaComissao = dr("Ic_EmpresaPagaComissao") Else .IcEmpresaPagaComissao = False
                    ' Ic_ExigidoPAFECF is copied as stored. No other column is adjusted here
                    ' according to its value.
                    If dr("Ic_ExigidoPAFECF") IsNot DBNull.Value Then .IcExigidoPAFECF = dr("Ic_ExigidoPAFECF") Else .IcExigidoPAFECF = False
                    ' No_RegraEmissaoVendaCaixa is another numeric code placed among the Ic_
                    ' options, with CInt(0) for NULL.
                    If dr("No_RegraEmissaoVendaCaixa") IsNot DBNull.Value Then .NoRegraEmissaoVendaCaixa = dr("No_RegraEmissaoVendaCaixa") Else .NoRegraEmissaoVendaCaixa = CInt(0)
                    If dr("Ic_ExigirDigitacaoContasAPagarNotaEntrada") IsNot DBNull.Value Then .IcExigirDigitacaoContasAPagarNotaEntrada = dr("Ic_ExigirDigitacaoContasAPagarNotaEntrada") Else .IcExigirDigitacaoContasAPagarNotaEntrada = False
                    If dr("Ic_ExigirDigitacaoContrapartidaDespesa") IsNot DBNull.Value Then .IcExigirDigitacaoContrapartidaDespesa = dr("Ic_ExigirDigitacaoContrapartidaDespesa") Else .IcExigirDigitacaoContrapartidaDespesa = False
                    If dr("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then .IcExigirHodometroNaVenda = dr("Ic_ExigirHodometroNaVenda") Else .IcExigirHodometroNaVenda = False
                    If dr("Ic_ExigirInclusaoDeDespesaCompraConsumo") IsNot DBNull.Value Then .IcExigirInclusaoDeDespesaCompraConsumo = dr("Ic_ExigirInclusaoDeDespesaCompraConsumo") Else .IcExigirInclusaoDeDespesaCompraConsumo = False
                    If dr("Ic_ExportaNotaConsumoPisCofins") IsNot DBNull.Value Then .IcExportaNotaConsumoPisCofins = dr("Ic_ExportaNotaConsumoPisCofins") Else .IcExportaNotaConsumoPisCofins = False
                    ' Ic_ExportarItemNfeModelo55DeFaturamentoParaSped is one of several export
                    ' switches read here. Each is independent, and nothing here checks them
                    ' against the SPED columns.
                    If dr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") IsNot DBNull.Value Then .IcExportarItemNfeModelo55DeFaturamentoParaSped = dr("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") Else .IcExportarItemNfeModelo55DeFaturamentoParaSped = False
                    If dr("Ic_FazerSangriaDeDinheiroPorLancamento") IsNot DBNull.Value Then .IcFazerSangriaDeDinheiroPorLancamento = dr("Ic_FazerSangriaDeDinheiroPorLancamento") Else .IcFazerSangriaDeDinheiroPorLancamento = False
                    If dr("Ic_FecharCaixaAposReducaoZ") IsNot DBNull.Value Then .IcFecharCaixaAposReducaoZ = dr("Ic_FecharCaixaAposReducaoZ") Else .IcFecharCaixaAposReducaoZ = False
                    If dr("Ic_ForcarEanProdutoQuandoCadastrado") IsNot DBNull.Value Then .IcForcarEanProdutoQuandoCadastrado = dr("Ic_ForcarEanProdutoQuandoCadastrado") Else .IcForcarEanProdutoQuandoCadastrado = False
                    If dr("Ic_ImprimirCFComPrecoLiquido") IsNot DBNull.Value Then .IcImprimirCFComPrecoLiquido = dr("Ic_ImprimirCFComPrecoLiquido") Else .IcImprimirCFComPrecoLiquido = False
                    ' Ic_IncluirSTNoRegistro54DoSintegra is copied as stored, with False for NULL.
                    If dr("Ic_IncluirSTNoRegistro54DoSintegra") IsNot DBNull.Value Then .IcIncluirSTNoRegistro54DoSintegra = dr("Ic_IncluirSTNoRegistro54DoSintegra") Else .IcIncluirSTNoRegistro54DoSintegra = False
                    If dr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") IsNot DBNull.Value Then .IcLancarInadiplenciaPerdidaNoFechamentoDiario = dr("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") Else .IcLancarInadiplenciaPerdidaNoFechamentoDiario = False
                    If dr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") IsNot DBNull.Value Then .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = dr("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") Else .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = False
                    If dr("Ic_MostrarOpcaoLiberacaoBicoNoPDV") IsNot DBNull.Value Then .IcMostrarOpcaoLiberacaoBicoNoPDV = dr("Ic_MostrarOpcaoLiberacaoBicoNoPDV") Else .IcMostrarOpcaoLiberacaoBicoNoPDV = False
                    If dr("Ic_MostrarVencimentoImpressaoCF") IsNot DBNull.Value Then .IcMostrarVencimentoImpressaoCF = dr("Ic_MostrarVencimentoImpressaoCF") Else .IcMostrarVencimentoImpressaoCF = False
                    If dr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") IsNot DBNull.Value Then .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = dr("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") Else .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = False
                    If dr("Ic_PermitidoAjustarRecebimentoPorValor") IsNot DBNull.Value Then .IcPermitidoAjustarRecebimentoPorValor = dr("Ic_PermitidoAjustarRecebimentoPorValor") Else .IcPermitidoAjustarRecebimentoPorValor = False
                    If dr("Ic_PermitirAjusteEstoquePorInventario") IsNot DBNull.Value Then .IcPermitirAjusteEstoquePorInventario = dr("Ic_PermitirAjusteEstoquePorInventario") Else .IcPermitirAjusteEstoquePorInventario = False
                    ' Ic_PermitirDataFuturaCaixaGeral and the following Ic_Permitir columns are
                    ' independent switches. Nothing here ties one to another.
                    If dr("Ic_PermitirDataFuturaCaixaGeral") IsNot DBNull.Value Then .IcPermitirDataFuturaCaixaGeral = dr("Ic_PermitirDataFuturaCaixaGeral") Else .IcPermitirDataFuturaCaixaGeral = False
                    If dr("Ic_PermitirDescontoCF") IsNot DBNull.Value Then .IcPermitirDescontoCF = dr("Ic_PermitirDescontoCF") Else .IcPermitirDescontoCF = False
                    If dr("Ic_PermitirDescontoItemCF") IsNot DBNull.Value Then .IcPermitirDescontoItemCF = dr("Ic_PermitirDescontoItemCF") Else .IcPermitirDescontoItemCF = False
                    If dr("Ic_PermitirGerarSintegraSemFechamentoDiario") IsNot DBNull.Value Then .IcPermitirGerarSintegraSemFechamentoDiario = dr("Ic_PermitirGerarSintegraSemFechamentoDiario") Else .IcPermitirGerarSintegraSemFechamentoDiario = False
                    If dr("Ic_PermitirLancamentoContaAPagarSemContrapartida") IsNot DBNull.Value Then .IcPermitirLancamentoContaAPagarSemContrapartida = dr("Ic_PermitirLancamentoContaAPagarSemContrapartida") Else .IcPermitirLancamentoContaAPagarSemContrapartida = False
                    If dr("Ic_PermitirLancamentoManualCaixaGeral") IsNot DBNull.Value Then .IcPermitirLancamentoManualCaixaGeral = dr("Ic_PermitirLancamentoManualCaixaGeral") Else .IcPermitirLancamentoManualCaixaGeral = False
                    If dr("Ic_PermitirLancamentoManualContaBanco") IsNot DBNull.Value Then .IcPermitirLancamentoManualContaBanco = dr("Ic_PermitirLancamentoManualContaBanco") Else .IcPermitirLancamentoManualContaBanco = False
                    If dr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") IsNot DBNull.Value Then .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = dr("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") Else .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = False
                    If dr("Ic_PermitirTransferenciaAbastecimento") IsNot DBNull.Value Then .IcPermitirTransferenciaAbastecimento = dr("Ic_PermitirTransferenciaAbastecimento") Else .IcPermitirTransferenciaAbastecimento = False
                    If dr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = dr("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") Else .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = False
                    ' Ic_Sincronizado is read like any other option, and the object receives its
                    ' stored value.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr("Ic_UtilizaCartaoIdentificarCliente") IsNot DBNull.Value Then .IcUtilizaCartaoIdentificarCliente = dr("Ic_UtilizaCartaoIdentificarCliente") Else .IcUtilizaCartaoIdentificarCliente = False
                    If dr("Ic_UtilizaColetaDeSangria") IsNot DBNull.Value Then .IcUtilizaColetaDeSangria = dr("Ic_UtilizaColetaDeSangria") Else .IcUtilizaColetaDeSangria = False
                    If dr("Ic_UtilizaTransferenciaEmbalagem") IsNot DBNull.Value Then .IcUtilizaTransferenciaEmbalagem = dr("Ic_UtilizaTransferenciaEmbalagem") Else .IcUtilizaTransferenciaEmbalagem = False
                    ' Ic_VerificarCheckSumNoFechamento is only the switch. The checksum values
                    ' themselves come from No_ChecksumPAF and No_CheckSum further down.
                    If dr("Ic_VerificarCheckSumNoFechamento") IsNot DBNull.Value Then .IcVerificarCheckSumNoFechamento = dr("Ic_VerificarCheckSumNoFechamento") Else .IcVerificarCheckSumNoFechamento = False
                    If dr("Ic_PermitirConciliacaoSeDiaFechado") IsNot DBNull.Value Then .IcPermitirConciliacaoSeDiaFechado = dr("Ic_PermitirConciliacaoSeDiaFechado") Else .IcPermitirConciliacaoSeDiaFechado = False
                    If dr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") IsNot DBNull.Value Then .IcPerguntarEmitirReducaoZNoFechamentoCaixa = dr("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") Else .IcPerguntarEmitirReducaoZNoFechamentoCaixa = False
                    ' Nm_MensagemBoleta is a text column despite its Nm_ prefix being used
                    ' elsewhere for names. It is read with the String.Empty default.
                    If dr("Nm_MensagemBoleta") IsNot DBNull.Value Then .NmMensagemBoleta = dr("Nm_MensagemBoleta") Else .NmMensagemBoleta = String.Empty
                    ' No_ChecksumPAF and No_CheckSum are two separate columns loaded into two
                    ' separate properties, both defaulting to 0. Nothing here compares one with
                    ' the other.
                    If dr("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = CInt(0)
                    If dr("No_MetodoApropriacaoCreditoPisCofins") IsNot DBNull.Value Then .NoMetodoApropriacaoCreditoPisCofins = dr("No_MetodoApropriacaoCreditoPisCofins") Else .NoMetodoApropriacaoCreditoPisCofins = CInt(0)
                    If dr("No_ModoControleVendaCartao") IsNot DBNull.Value Then .NoModoControleVendaCartao = dr("No_ModoControleVendaCartao") Else .NoModoControleVendaCartao = CInt(0)
                    If dr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") IsNot DBNull.Value Then .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = dr("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") Else .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = CInt(0)
                    ' No_RegimeEscrituracao is one of several numeric tax options. Each takes
                    ' CInt(0) on its own, so a mix of set and unset options is possible in one
                    ' row.
                    If dr("No_RegimeEscrituracao") IsNot DBNull.Value Then .NoRegimeEscrituracao = dr("No_RegimeEscrituracao") Else .NoRegimeEscrituracao = CInt(0)
                    If dr("No_TipoDescontoPadraoCF") IsNot DBNull.Value Then .NoTipoDescontoPadraoCF = dr("No_TipoDescontoPadraoCF") Else .NoTipoDescontoPadraoCF = CInt(0)
                    If dr("No_TipoImpressaoBoleta") IsNot DBNull.Value Then .NoTipoImpressaoBoleta = dr("No_TipoImpressaoBoleta") Else .NoTipoImpressaoBoleta = CInt(0)
                    ' No_TipoRegistroICMS, No_TipoSpedPisCofins and No_TipoTributacaoFederal are
                    ' loaded independently, with no cross-check between them.
                    If dr("No_TipoRegistroICMS") IsNot DBNull.Value Then .NoTipoRegistroICMS = dr("No_TipoRegistroICMS") Else .NoTipoRegistroICMS = CInt(0)
                    If dr("No_TipoRelatorioAnaliticoDoCaixa") IsNot DBNull.Value Then .NoTipoRelatorioAnaliticoDoCaixa = dr("No_TipoRelatorioAnaliticoDoCaixa") Else .NoTipoRelatorioAnaliticoDoCaixa = CInt(0)
                    If dr("No_TipoSpedPisCofins") IsNot DBNull.Value Then .NoTipoSpedPisCofins = dr("No_TipoSpedPisCofins") Else .NoTipoSpedPisCofins = CInt(0)
                    If dr("No_TipoTelaInicialDeVendas") IsNot DBNull.Value Then .NoTipoTelaInicialDeVendas = dr("No_TipoTelaInicialDeVendas") Else .NoTipoTelaInicialDeVendas = CInt(0)
                    ' No_TipoTributacaoFederal is read separately from
                    ' No_OpcaoTributacaoReceitaFederal near the top of the block, and the two may
                    ' hold unrelated codes.
                    If dr("No_TipoTributacaoFederal") IsNot DBNull.Value Then .NoTipoTributacaoFederal = dr("No_TipoTributacaoFederal") Else .NoTipoTributacaoFederal = CInt(0)
                    ' No_UltimoNsuDeNfe reads NULL as 0, the same value as a stored zero.
                    If dr("No_UltimoNsuDeNfe") IsNot DBNull.Value Then .NoUltimoNsuDeNfe = dr("No_UltimoNsuDeNfe") Else .NoUltimoNsuDeNfe = CInt(0)
                    ' A NULL quantity reads as 0. Callers that use these as limits or counts get a
                    ' zero limit, not "no limit".
                    If dr("Qt_BloqAutCredito") IsNot DBNull.Value Then .QtBloqAutCredito = dr("Qt_BloqAutCredito") Else .QtBloqAutCredito = CByte(0)
                    If dr("Qt_CanCredito") IsNot DBNull.Value Then .QtCanCredito = dr("Qt_CanCredito") Else .QtCanCredito = CByte(0)
                    ' The three Qt_ columns ending in Balanca are read as integers. Nothing here
                    ' checks their sum or range, so a NULL in any of them yields a length of 0
                    ' characters.
                    If dr("Qt_CaracterPesoBalanca") IsNot DBNull.Value Then .QtCaracterPesoBalanca = dr("Qt_CaracterPesoBalanca") Else .QtCaracterPesoBalanca = CInt(0)
                    If dr("Qt_CaractersCodigoProdutoBalanca") IsNot DBNull.Value Then .QtCaractersCodigoProdutoBalanca = dr("Qt_CaractersCodigoProdutoBalanca") Else .QtCaractersCodigoProdutoBalanca = CInt(0)
                    If dr("Qt_CaracterValorTotalBalanca") IsNot DBNull.Value Then .QtCaracterValorTotalBalanca = dr("Qt_CaracterValorTotalBalanca") Else .QtCaracterValorTotalBalanca = CInt(0)
                    ' Qt_CarCob1 to Qt_CarCob3 use a Byte zero, matching the defaults of
                    ' Fl_CarCob1 to Fl_CarCob3 read earlier.
                    If dr("Qt_CarCob1") IsNot DBNull.Value Then .QtCarCob1 = dr("Qt_CarCob1") Else .QtCarCob1 = CByte(0)
                    If dr("Qt_CarCob2") IsNot DBNull.Value Then .QtCarCob2 = dr("Qt_CarCob2") Else .QtCarCob2 = CByte(0)
                    If dr("Qt_CarCob3") IsNot DBNull.Value Then .QtCarCob3 = dr("Qt_CarCob3") Else .QtCarCob3 = CByte(0)
                    ' Qt_DiasAtrasoPermitirLibCredito uses a Byte default. If the property is a
                    ' Byte, a stored count must stay within 0 to 255, and a value such as 400
                    ' would throw OverflowException and end the load.
                    If dr("Qt_DiasAtrasoPermitirLibCredito") IsNot DBNull.Value Then .QtDiasAtrasoPermitirLibCredito = dr("Qt_DiasAtrasoPermitirLibCredito") Else .QtDiasAtrasoPermitirLibCredito = CByte(0)
                    ' The day counts on this and the next three lines default to an Integer 0,
                    ' unlike the Byte-defaulted day counts around them.
                    If dr("Qt_DiasCompensacaoChequeLimiteCredito") IsNot DBNull.Value Then .QtDiasCompensacaoChequeLimiteCredito = dr("Qt_DiasCompensacaoChequeLimiteCredito") Else .QtDiasCompensacaoChequeLimiteCredito = CInt(0)
                    If dr("Qt_DiasConCobIns") IsNot DBNull.Value Then .QtDiasConCobIns = dr("Qt_DiasConCobIns") Else .QtDiasConCobIns = CInt(0)
                    If dr("Qt_DiasPermitidoAbrirCaixaAntigo") IsNot DBNull.Value Then .QtDiasPermitidoAbrirCaixaAntigo = dr("Qt_DiasPermitidoAbrirCaixaAntigo") Else .QtDiasPermitidoAbrirCaixaAntigo = CInt(0)
                    If dr("Qt_DiasPermitirMovimentoAposUltimoFechamento") IsNot DBNull.Value Then .QtDiasPermitirMovimentoAposUltimoFechamento = dr("Qt_DiasPermitirMovimentoAposUltimoFechamento") Else .QtDiasPermitirMovimentoAposUltimoFechamento = CInt(0)
                    ' Qt_DiasSemCobrarJuros is read independently of Tx_Mora below. A row can hold
                    ' a mora rate with zero grace days, or the reverse.
                    If dr("Qt_DiasSemCobrarJuros") IsNot DBNull.Value Then .QtDiasSemCobrarJuros = dr("Qt_DiasSemCobrarJuros") Else .QtDiasSemCobrarJuros = CByte(0)
                    ' Qt_MaximaMostrarAbastecimentosPendentes, Qt_MaximaTransfEmbalagem and
                    ' Qt_MaximoAbastecimentoPorCupom are maximums that each read NULL as 0.
                    If dr("Qt_MaximaMostrarAbastecimentosPendentes") IsNot DBNull.Value Then .QtMaximaMostrarAbastecimentosPendentes = dr("Qt_MaximaMostrarAbastecimentosPendentes") Else .QtMaximaMostrarAbastecimentosPendentes = CInt(0)
                    If dr("Qt_MaximaTransfEmbalagem") IsNot DBNull.Value Then .QtMaximaTransfEmbalagem = dr("Qt_MaximaTransfEmbalagem") Else .QtMaximaTransfEmbalagem = CInt(0)
                    If dr("Qt_MaximoAbastecimentoPorCupom") IsNot DBNull.Value Then .QtMaximoAbastecimentoPorCupom = dr("Qt_MaximoAbastecimentoPorCupom") Else .QtMaximoAbastecimentoPorCupom = CInt(0)
                    If dr("Qt_ProAdmCobranca") IsNot DBNull.Value Then .QtProAdmCobranca = dr("Qt_ProAdmCobranca") Else .QtProAdmCobranca = CByte(0)
                    ' Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica is a count in seconds that
                    ' is copied as stored. A NULL gives 0 seconds.
                    If dr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") IsNot DBNull.Value Then .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = dr("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") Else .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = CInt(0)
                    ' The rates (Tx_) read NULL as Decimal.Zero. Any amount multiplied by a NULL
                    ' rate therefore yields 0, for example 100.00 × 0 = 0.00, rather than an
                    ' error.
                    If dr("Tx_Cofins") IsNot DBNull.Value Then .TxCofins = dr("Tx_Cofins") Else .TxCofins = Decimal.Zero
                    ' Tx_ComissaoPadrao is read independently of Ic_EmpresaPagaComissao. A rate
                    ' may be present while the option is False.
                    If dr("Tx_ComissaoPadrao") IsNot DBNull.Value Then .TxComissaoPadrao = dr("Tx_ComissaoPadrao") Else .TxComissaoPadrao = Decimal.Zero
                    ' Tx_Iss is copied as a Decimal, so its scale comes from the stored value and
                    ' no rounding takes place here.
                    If dr("Tx_Iss") IsNot DBNull.Value Then .TxIss = dr("Tx_Iss") Else .TxIss = Decimal.Zero
                    ' Tx_MargemTransferenciaEmbalagemMaxima and
                    ' Tx_MargemTransferenciaEmbalagemMinima are read separately. Nothing here
                    ' checks that the minimum does not exceed the maximum; with both NULL, the two
                    ' are 0.
                    If dr("Tx_MargemTransferenciaEmbalagemMaxima") IsNot DBNull.Value Then .TxMargemTransferenciaEmbalagemMaxima = dr("Tx_MargemTransferenciaEmbalagemMaxima") Else .TxMargemTransferenciaEmbalagemMaxima = Decimal.Zero
                    If dr("Tx_MargemTransferenciaEmbalagemMinima") IsNot DBNull.Value Then .TxMargemTransferenciaEmbalagemMinima = dr("Tx_MargemTransferenciaEmbalagemMinima") Else .TxMargemTransferenciaEmbalagemMinima = Decimal.Zero
                    ' Tx_MaxPerdaSobra is a Decimal rate that is 0 when NULL.
                    If dr("Tx_MaxPerdaSobra") IsNot DBNull.Value Then .TxMaxPerdaSobra = dr("Tx_MaxPerdaSobra") Else .TxMaxPerdaSobra = Decimal.Zero
                    If dr("Tx_Mora") IsNot DBNull.Value Then .TxMora = dr("Tx_Mora") Else .TxMora = Decimal.Zero
                    ' Tx_Pis and Tx_Cofins are independent rates. A row can carry one and not the
                    ' other.
                    If dr("Tx_Pis") IsNot DBNull.Value Then .TxPis = dr("Tx_Pis") Else .TxPis = Decimal.Zero
                    ' The monetary values (Vl_) also read NULL as Decimal.Zero. A NULL threshold
                    ' such as Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta becomes 0, and
                    ' no positive amount is below it.
                    If dr("Vl_ChequeMaior") IsNot DBNull.Value Then .VlChequeMaior = dr("Vl_ChequeMaior") Else .VlChequeMaior = Decimal.Zero
                    If dr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") IsNot DBNull.Value Then .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = dr("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") Else .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = Decimal.Zero
                    ' Vl_DespesaBoleta is loaded separately from the threshold on the line above.
                    ' Both are read as stored, with no check on how they relate.
                    If dr("Vl_DespesaBoleta") IsNot DBNull.Value Then .VlDespesaBoleta = dr("Vl_DespesaBoleta") Else .VlDespesaBoleta = Decimal.Zero
                    ' Vl_PadraoLimiteCreditoCliente reads NULL as Decimal.Zero, so a default
                    ' credit limit that was never set shows as 0.00.
                    If dr("Vl_PadraoLimiteCreditoCliente") IsNot DBNull.Value Then .VlPadraoLimiteCreditoCliente = dr("Vl_PadraoLimiteCreditoCliente") Else .VlPadraoLimiteCreditoCliente = Decimal.Zero
                    ' This column and the next few come after the Vl_ block. Because every lookup
                    ' is by name, their position in this list has no effect on the result.
                    If dr("Ic_UtilizaFluxoDeCaixa") IsNot DBNull.Value Then .IcUtilizaFluxoDeCaixa = dr("Ic_UtilizaFluxoDeCaixa") Else .IcUtilizaFluxoDeCaixa = False
                    If dr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") IsNot DBNull.Value Then .IcValidarFechamentoCartaoComCaixasNoFechamento = dr("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") Else .IcValidarFechamentoCartaoComCaixasNoFechamento = False
                    If dr("No_ModoMostrarPendenciaNoAcertoAbastecimento") IsNot DBNull.Value Then .NoModoMostrarPendenciaNoAcertoAbastecimento = dr("No_ModoMostrarPendenciaNoAcertoAbastecimento") Else .NoModoMostrarPendenciaNoAcertoAbastecimento = CInt(0)
                    ' Ds_RNTRC is copied as text, with String.Empty for NULL.
                    If dr("Ds_RNTRC") IsNot DBNull.Value Then .DsRNTRC = dr("Ds_RNTRC") Else .DsRNTRC = String.Empty
                    ' Cd_CgcCpf, Nm_Fantasia, Nm_Pessoa, Cd_IEstRg and Nm_EMail are identification
                    ' data of the company itself. They come in the same result set as the
                    ' settings.
                    If dr("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = dr("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    ' Nm_Fantasia and Nm_Pessoa are two separate names for the same company.
                    ' Either may be empty while the other is filled.
                    If dr("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = dr("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    ' Ic_PermitirAlterarNotaFaturamento and the three lines after it are more
                    ' independent switches that read NULL as False.
                    If dr("Ic_PermitirAlterarNotaFaturamento") IsNot DBNull.Value Then .IcPermitirAlterarNotaFaturamento = dr("Ic_PermitirAlterarNotaFaturamento") Else .IcPermitirAlterarNotaFaturamento = False
                    If dr("Ic_PermitirSomenteCaixaSequencial1") IsNot DBNull.Value Then .IcPermitirSomenteCaixaSequencial1 = dr("Ic_PermitirSomenteCaixaSequencial1") Else .IcPermitirSomenteCaixaSequencial1 = False
                    If dr("Ic_ExportarNotaDeEntradaSemCredito") IsNot DBNull.Value Then .IcExportarNotaDeEntradaSemCredito = dr("Ic_ExportarNotaDeEntradaSemCredito") Else .IcExportarNotaDeEntradaSemCredito = False
                    If dr("Ic_PermitirCupomAcertadoParaClienteBloqueado") IsNot DBNull.Value Then .IcPermitirCupomAcertadoParaClienteBloqueado = dr("Ic_PermitirCupomAcertadoParaClienteBloqueado") Else .IcPermitirCupomAcertadoParaClienteBloqueado = False
                    ' Cd_IEstRg is text like Cd_CgcCpf, so its stored format reaches the property
                    ' unchanged.
                    If dr("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = dr("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If dr("Nm_EMail") IsNot DBNull.Value Then .NmEMail = dr("Nm_EMail") Else .NmEMail = String.Empty
                    ' Cd_TipoApuracaoPisCofins is an Integer code read separately from
                    ' No_MetodoApropriacaoCreditoPisCofins and No_TipoSpedPisCofins.
                    If dr("Cd_TipoApuracaoPisCofins") IsNot DBNull.Value Then .CdTipoApuracaoPisCofins = dr("Cd_TipoApuracaoPisCofins") Else .CdTipoApuracaoPisCofins = CInt(0)
                    ' Ds_SerieCertificadoNfe is copied as stored text. When NULL, the property
                    ' holds String.Empty.
                    If dr("Ds_SerieCertificadoNfe") IsNot DBNull.Value Then .DsSerieCertificadoNfe = dr("Ds_SerieCertificadoNfe") Else .DsSerieCertificadoNfe = String.Empty
                    ' Fl_ControlarLimiteCreditoVendaCheque is an Fl_ column that defaults to
                    ' False, not a Byte zero.
                    If dr("Fl_ControlarLimiteCreditoVendaCheque") IsNot DBNull.Value Then .FlControlarLimiteCreditoVendaCheque = dr("Fl_ControlarLimiteCreditoVendaCheque") Else .FlControlarLimiteCreditoVendaCheque = False
                    ' Qt_AbastecimentoPorCupomEmEmissaoAutomatica is a different column from
                    ' Qt_MaximoAbastecimentoPorCupom above. Both are loaded, and nothing here
                    ' relates one to the other.
                    If dr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") IsNot DBNull.Value Then .QtAbastecimentoPorCupomEmEmissaoAutomatica = dr("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") Else .QtAbastecimentoPorCupomEmEmissaoAutomatica = CInt(0)
                    ' No_ModoAjusteKardexComLmc is a numeric mode with CInt(0) for NULL.
                    If dr("No_ModoAjusteKardexComLmc") IsNot DBNull.Value Then .NoModoAjusteKardexComLmc = dr("No_ModoAjusteKardexComLmc") Else .NoModoAjusteKardexComLmc = CInt(0)
                    If dr("Ic_PermitirIncluirChequeTrocoNoTroco") IsNot DBNull.Value Then .IcPermitirIncluirChequeTrocoNoTroco = dr("Ic_PermitirIncluirChequeTrocoNoTroco") Else .IcPermitirIncluirChequeTrocoNoTroco = False
                    If dr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") IsNot DBNull.Value Then .IcExigirDataAbastecimentoIgualDataDoCaixa = dr("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") Else .IcExigirDataAbastecimentoIgualDataDoCaixa = False
                    If dr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") IsNot DBNull.Value Then .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = dr("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") Else .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = False
                    ' Ic_VendeCombustiveis is loaded like the other switches. No fuel-related
                    ' setting read here depends on its value.
                    If dr("Ic_VendeCombustiveis") IsNot DBNull.Value Then .IcVendeCombustiveis = dr("Ic_VendeCombustiveis") Else .IcVendeCombustiveis = False
                    ' No_ModoCalcularAcumuloVeiculo is a numeric mode, 0 when NULL.
                    If dr("No_ModoCalcularAcumuloVeiculo") IsNot DBNull.Value Then .NoModoCalcularAcumuloVeiculo = dr("No_ModoCalcularAcumuloVeiculo") Else .NoModoCalcularAcumuloVeiculo = CInt(0)
                    ' No_Atualizacao, No_BDFezAtualizacao and No_CheckSum are read like every
                    ' other integer column. NULL becomes 0.
                    If dr("No_Atualizacao") IsNot DBNull.Value Then .NoAtualizacao = dr("No_Atualizacao") Else .NoAtualizacao = CInt(0)
                    ' No_BDFezAtualizacao is read independently of No_Atualizacao on the line
                    ' above, and nothing here compares the two numbers.
                    If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = CInt(0)
                    ' This is the last column mapped. Once it is assigned, the object holds every
                    ' value this method loads and is ready to be added to the list.
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = CInt(0)

                End With

                ' The object is added only after every column has been mapped. A conversion
                ' failure on any field therefore leaves that row out, and the exception ends the
                ' load.
                listaDeRetorno.Add(bo)

            Loop

        Catch ex As Exception
            ' The exception is passed on to the caller after the Finally block has run. Objects
            ' already added to the list are not returned.
            Throw ex
        Finally
            ' Runs on success and on any failure, including the permission error, and closes the
            ' connection opened before the check.
            BDados.FecharConexao()
            ' The reader is closed only if the query got far enough to return one; see the Nothing
            ' initialisation above.
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Reached only when every row mapped without error.
        Return listaDeRetorno
    End Function

End Class
