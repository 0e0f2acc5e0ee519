' Loads one user from the database into a UsuarioBO and sets every permission flag, limit and
' setting on it, including those whose columns are null. The steps run in a fixed order. It checks
' the codes, creates the DAL through FabricaDeDados and tests the "Consultar" permission with
' _acessoPermitido. It then opens a reader over BDados and copies the first row column by column
' inside a With block. The new object is built with the same BDados that ran the query. Once the
' reader is open, Finally closes it on every exit, and the caller gets the filled object or
' Nothing.
Imports BriviLio.Valor.Controlador

Partial Public Class UsuarioBP
    ''' <summary>
    ''' Loads one user by person code or user code, with every permission flag and setting filled
    ''' in. Returns Nothing when the lookup finds no row. At least one code must be nonzero; which
    ''' code the query matches on is decided by the DAL.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As UsuarioBO
        ' Only the pair where both codes are zero is rejected. (0, 7) and (12, 0) both go on to
        ' the query, and a negative code is not rejected here. This check runs before the
        ' permission test, so a missing code is reported even to a caller without query rights.
        If CdPessoaUsuaria = 0 And CdUsuario = 0 Then
            ' This is a plain Exception, not ErroGenericoException, and it is thrown outside the
            ' Try. A handler that catches only ErroGenericoException sees the permission refusal
            ' below but not this one.
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If
        ' The DAL is created outside the Try. If the factory throws, no reader exists yet and
        ' there is nothing for Finally to close.
        Dim dao As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        ' This starts as Nothing so Finally can tell whether a reader was ever opened. It stays
        ' Nothing if the permission check or the DAL call throws.
        Dim dr As Data.Common.DbDataReader = Nothing
        ' This stays Nothing unless a row is read, and that Nothing is the not-found result.
        Dim bo As UsuarioBO = Nothing
        ' The Try covers the permission test, the query and the whole copy, so all three share one
        ' exit. Either control falls through to Return bo after End Try, or an exception leaves
        ' through the Catch and Finally below. Steps above this line, the code check and the
        ' factory call, get no such handling. Moving a step across this line therefore changes
        ' whether Finally runs after that step fails.
        Try
            ' The permission check sits inside the Try and before the query. A refused caller
            ' never reaches the database, and the refusal still passes through the Catch and
            ' Finally.
            If Not _acessoPermitido("Consultar") Then
                ' The refusal carries a fixed message that names no user and no code. The Catch
                ' below rethrows the same exception object, so a caller that catches
                ' ErroGenericoException receives this very instance, message included, after
                ' Finally has run.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Every column name read below must be in this result set. Reading a name the reader
            ' lacks throws IndexOutOfRangeException, and the half-filled object is never returned.
            dr = dao._obter(BDados, CdPessoaUsuaria, CdUsuario)
            ' Only the first row is read; any further rows the query returns are ignored. With no
            ' row, bo stays Nothing and no error is raised.
            If dr.Read Then
                ' The new object is given the same BDados that ran the query.
                bo = New UsuarioBO(BDados)
                ' dr(...) returns Object, and each value goes straight to a typed property with no
                ' CType or DirectCast. This compiles only with Option Strict Off, and every
                ' conversion is deferred to run time, one line at a time. All assignments land on
                ' the bo created just above, which is handed back only after End Try. So the
                ' caller either gets an object on which every line below has run, or gets no
                ' object.
                With bo
                    ' Every line below follows one pattern. A DBNull column gets a fixed default;
                    ' otherwise the raw value is assigned and converted to the property's type. A
                    ' stored value that cannot convert throws InvalidCastException, and that
                    ' aborts the whole load.
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = dr("Cd_Funcionario") Else .CdFuncionario = 0
                    ' The codes on the returned object come from the row, not from the arguments.
                    ' A lookup by user code alone still fills the person code, and the other way
                    ' round.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    ' A null Cd_Usuario becomes 0, the same value the opening check reads as not
                    ' given. If both code columns are null, passing bo.CdPessoaUsuaria and
                    ' bo.CdUsuario back into _obter means (0, 0), and the opening check throws.
                    ' The ByRef arguments are never written in this method, so the caller's
                    ' variables keep the codes it passed, even when the row holds different ones.
                    If dr("Cd_Usuario") IsNot DBNull.Value Then .CdUsuario = dr("Cd_Usuario") Else .CdUsuario = 0
                    ' Ds_CriptoSenha goes into DsCriptoSenha exactly as the reader returns it;
                    ' this method does not hash, decode or compare it. An empty DsCriptoSenha can
                    ' mean either a database null or a stored empty string. Code that tests this
                    ' property for an unset value should compare it against String.Empty, not
                    ' Nothing.
                    If dr("Ds_CriptoSenha") IsNot DBNull.Value Then .DsCriptoSenha = dr("Ds_CriptoSenha") Else .DsCriptoSenha = String.Empty
                    ' Flag columns map null to String.Empty. Callers cannot tell a null flag from
                    ' one stored as an empty string, and a comparison against any non-empty flag
                    ' value fails for both.
                    If dr("Fl_DescontoAbastecimento") IsNot DBNull.Value Then .FlDescontoAbastecimento = dr("Fl_DescontoAbastecimento") Else .FlDescontoAbastecimento = String.Empty
                    ' From here the module flags mostly come in sets of four columns with suffixes
                    ' _A, _C, _E and _I. Each column is copied to the property of the same name
                    ' without the underscore, so adding a set means four lines here and four
                    ' columns in the DAL query.
                    If dr("FlCBancos_A") IsNot DBNull.Value Then .FlCBancosA = dr("FlCBancos_A") Else .FlCBancosA = String.Empty
                    ' The mixed casing, as in FlcBancos_C beside FlCBancos_A, is kept as it
                    ' stands. VB member names are case-insensitive, so FlcBancosC and FlCBancosC
                    ' would name the same property.
                    If dr("FlcBancos_C") IsNot DBNull.Value Then .FlcBancosC = dr("FlcBancos_C") Else .FlcBancosC = String.Empty
                    ' Each line looks up its column twice, once for the DBNull test and once for
                    ' the value. Both lookups see the same row, because nothing between them calls
                    ' Read again.
                    If dr("FlcBancos_E") IsNot DBNull.Value Then .FlcBancosE = dr("FlcBancos_E") Else .FlcBancosE = String.Empty
                    If dr("FlCBancos_I") IsNot DBNull.Value Then .FlCBancosI = dr("FlCBancos_I") Else .FlCBancosI = String.Empty
                    ' Each of the four lines in a set reads its own column on its own. A null in
                    ' FlCBicos_A has no effect on FlCBicos_C, so a set can come back with some
                    ' properties filled and others String.Empty.
                    If dr("FlCBicos_A") IsNot DBNull.Value Then .FlCBicosA = dr("FlCBicos_A") Else .FlCBicosA = String.Empty
                    If dr("FlCBicos_C") IsNot DBNull.Value Then .FlCBicosC = dr("FlCBicos_C") Else .FlCBicosC = String.Empty
                    If dr("FlCBicos_E") IsNot DBNull.Value Then .FlCBicosE = dr("FlCBicos_E") Else .FlCBicosE = String.Empty
                    If dr("FlCBicos_I") IsNot DBNull.Value Then .FlCBicosI = dr("FlCBicos_I") Else .FlCBicosI = String.Empty
                    If dr("FlcCarCob_A") IsNot DBNull.Value Then .FlcCarCobA = dr("FlcCarCob_A") Else .FlcCarCobA = String.Empty
                    If dr("FlcCarCob_C") IsNot DBNull.Value Then .FlcCarCobC = dr("FlcCarCob_C") Else .FlcCarCobC = String.Empty
                    If dr("FlcCarCob_E") IsNot DBNull.Value Then .FlcCarCobE = dr("FlcCarCob_E") Else .FlcCarCobE = String.Empty
                    If dr("FlcCarCob_I") IsNot DBNull.Value Then .FlcCarCobI = dr("FlcCarCob_I") Else .FlcCarCobI = String.Empty
                    ' Worked case: if FlCCartao_A holds a one-character string, FlCCartaoA gets
                    ' that same string. If the column is null, FlCCartaoA is set to String.Empty
                    ' and not left at whatever value the UsuarioBO constructor gave it.
                    If dr("FlCCartao_A") IsNot DBNull.Value Then .FlCCartaoA = dr("FlCCartao_A") Else .FlCCartaoA = String.Empty
                    If dr("FlCCartao_C") IsNot DBNull.Value Then .FlCCartaoC = dr("FlCCartao_C") Else .FlCCartaoC = String.Empty
                    If dr("FlCCartao_E") IsNot DBNull.Value Then .FlCCartaoE = dr("FlCCartao_E") Else .FlCCartaoE = String.Empty
                    If dr("FlCCartao_I") IsNot DBNull.Value Then .FlCCartaoI = dr("FlCCartao_I") Else .FlCCartaoI = String.Empty
                    ' Every If in this block assigns its property on both branches. No property
                    ' set here keeps the value the constructor gave it. Deleting a line leaves
                    ' that constructor value in place instead of the column's value or its
                    ' default.
                    If dr("FlCCliente_A") IsNot DBNull.Value Then .FlCClienteA = dr("FlCCliente_A") Else .FlCClienteA = String.Empty
                    If dr("FlCCliente_C") IsNot DBNull.Value Then .FlCClienteC = dr("FlCCliente_C") Else .FlCClienteC = String.Empty
                    If dr("FlCCliente_E") IsNot DBNull.Value Then .FlCClienteE = dr("FlCCliente_E") Else .FlCClienteE = String.Empty
                    If dr("FlCCliente_I") IsNot DBNull.Value Then .FlCClienteI = dr("FlCCliente_I") Else .FlCClienteI = String.Empty
                    ' Single-suffix columns like this one have no _A, _C or _E partner. Only the
                    ' one property is filled.
                    If dr("FlcClienteCobBloq_I") IsNot DBNull.Value Then .FlcClienteCobBloqI = dr("FlcClienteCobBloq_I") Else .FlcClienteCobBloqI = String.Empty
                    ' The single-suffix lines are not tied to the FlCCliente set above them. A
                    ' user can have FlCClienteA filled while FlcClienteComI is String.Empty, and
                    ' nothing here relates the two.
                    If dr("FlcClienteCom_I") IsNot DBNull.Value Then .FlcClienteComI = dr("FlcClienteCom_I") Else .FlcClienteComI = String.Empty
                    If dr("FlCClienteCred_I") IsNot DBNull.Value Then .FlCClienteCredI = dr("FlCClienteCred_I") Else .FlCClienteCredI = String.Empty
                    If dr("FlCClienteLibCredito_I") IsNot DBNull.Value Then .FlCClienteLibCreditoI = dr("FlCClienteLibCredito_I") Else .FlCClienteLibCreditoI = String.Empty
                    If dr("FlCClienteLibVendaCupomAssinado_I") IsNot DBNull.Value Then .FlCClienteLibVendaCupomAssinadoI = dr("FlCClienteLibVendaCupomAssinado_I") Else .FlCClienteLibVendaCupomAssinadoI = String.Empty
                    ' The null test compares by reference with DBNull.Value, the single instance
                    ' the reader returns for a database null. A column that holds an empty string
                    ' is not DBNull; it is copied as an empty string and so ends up the same as a
                    ' null.
                    If dr("FlCConBan_A") IsNot DBNull.Value Then .FlCConBanA = dr("FlCConBan_A") Else .FlCConBanA = String.Empty
                    If dr("FlCConBan_C") IsNot DBNull.Value Then .FlCConBanC = dr("FlCConBan_C") Else .FlCConBanC = String.Empty
                    If dr("FlCConBan_E") IsNot DBNull.Value Then .FlCConBanE = dr("FlCConBan_E") Else .FlCConBanE = String.Empty
                    If dr("FlCConBan_I") IsNot DBNull.Value Then .FlCConBanI = dr("FlCConBan_I") Else .FlCConBanI = String.Empty
                    ' The _U suffix appears on only a few columns. It is copied the same way as
                    ' the others, with null reading as String.Empty.
                    If dr("FlcCondEspecialPreco_U") IsNot DBNull.Value Then .FlcCondEspecialPrecoU = dr("FlcCondEspecialPreco_U") Else .FlcCondEspecialPrecoU = String.Empty
                    ' From Cd_Funcionario down to Tx_MaximoDescontoItemCF, the lines run in
                    ' largely alphabetical order of column name, ignoring case, and this makes a
                    ' missing or doubled column easier to spot. Each line reads a different column
                    ' by name into a different property, so moving a line does not change which
                    ' value lands in which property.
                    If dr("FlCFornecedor_A") IsNot DBNull.Value Then .FlCFornecedorA = dr("FlCFornecedor_A") Else .FlCFornecedorA = String.Empty
                    If dr("FlCFornecedor_C") IsNot DBNull.Value Then .FlCFornecedorC = dr("FlCFornecedor_C") Else .FlCFornecedorC = String.Empty
                    If dr("FlCFornecedor_E") IsNot DBNull.Value Then .FlCFornecedorE = dr("FlCFornecedor_E") Else .FlCFornecedorE = String.Empty
                    If dr("FlCFornecedor_I") IsNot DBNull.Value Then .FlCFornecedorI = dr("FlCFornecedor_I") Else .FlCFornecedorI = String.Empty
                    If dr("FlCFuncionario_A") IsNot DBNull.Value Then .FlCFuncionarioA = dr("FlCFuncionario_A") Else .FlCFuncionarioA = String.Empty
                    If dr("FlCFuncionario_C") IsNot DBNull.Value Then .FlCFuncionarioC = dr("FlCFuncionario_C") Else .FlCFuncionarioC = String.Empty
                    If dr("FlCFuncionario_E") IsNot DBNull.Value Then .FlCFuncionarioE = dr("FlCFuncionario_E") Else .FlCFuncionarioE = String.Empty
                    If dr("FlCFuncionario_I") IsNot DBNull.Value Then .FlCFuncionarioI = dr("FlCFuncionario_I") Else .FlCFuncionarioI = String.Empty
                    If dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I") IsNot DBNull.Value Then .FlCLiberarLimiteCreditoAcimaValorPadraoI = dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I") Else .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
                    If dr("FlCPonVen_A") IsNot DBNull.Value Then .FlCPonVenA = dr("FlCPonVen_A") Else .FlCPonVenA = String.Empty
                    If dr("FlCPonVen_C") IsNot DBNull.Value Then .FlCPonVenC = dr("FlCPonVen_C") Else .FlCPonVenC = String.Empty
                    If dr("FlCPonVen_E") IsNot DBNull.Value Then .FlCPonVenE = dr("FlCPonVen_E") Else .FlCPonVenE = String.Empty
                    If dr("FlCPonVen_I") IsNot DBNull.Value Then .FlCPonVenI = dr("FlCPonVen_I") Else .FlCPonVenI = String.Empty
                    If dr("FlCProdutos_A") IsNot DBNull.Value Then .FlCProdutosA = dr("FlCProdutos_A") Else .FlCProdutosA = String.Empty
                    If dr("FlCProdutos_C") IsNot DBNull.Value Then .FlCProdutosC = dr("FlCProdutos_C") Else .FlCProdutosC = String.Empty
                    If dr("FlCProdutos_E") IsNot DBNull.Value Then .FlCProdutosE = dr("FlCProdutos_E") Else .FlCProdutosE = String.Empty
                    If dr("FlCProdutos_I") IsNot DBNull.Value Then .FlCProdutosI = dr("FlCProdutos_I") Else .FlCProdutosI = String.Empty
                    If dr("FlCSecoes_A") IsNot DBNull.Value Then .FlCSecoesA = dr("FlCSecoes_A") Else .FlCSecoesA = String.Empty
                    If dr("FlCSecoes_C") IsNot DBNull.Value Then .FlCSecoesC = dr("FlCSecoes_C") Else .FlCSecoesC = String.Empty
                    If dr("FlCSecoes_E") IsNot DBNull.Value Then .FlCSecoesE = dr("FlCSecoes_E") Else .FlCSecoesE = String.Empty
                    If dr("FlCSecoes_I") IsNot DBNull.Value Then .FlCSecoesI = dr("FlCSecoes_I") Else .FlCSecoesI = String.Empty
                    If dr("FlCUsuarios_A") IsNot DBNull.Value Then .FlCUsuariosA = dr("FlCUsuarios_A") Else .FlCUsuariosA = String.Empty
                    If dr("FlCUsuarios_C") IsNot DBNull.Value Then .FlCUsuariosC = dr("FlCUsuarios_C") Else .FlCUsuariosC = String.Empty
                    If dr("FlCUsuarios_E") IsNot DBNull.Value Then .FlCUsuariosE = dr("FlCUsuarios_E") Else .FlCUsuariosE = String.Empty
                    If dr("FlCUsuarios_I") IsNot DBNull.Value Then .FlCUsuariosI = dr("FlCUsuarios_I") Else .FlCUsuariosI = String.Empty
                    If dr("FlCVeiculos_A") IsNot DBNull.Value Then .FlCVeiculosA = dr("FlCVeiculos_A") Else .FlCVeiculosA = String.Empty
                    If dr("FlCVeiculos_C") IsNot DBNull.Value Then .FlCVeiculosC = dr("FlCVeiculos_C") Else .FlCVeiculosC = String.Empty
                    If dr("FlCVeiculos_E") IsNot DBNull.Value Then .FlCVeiculosE = dr("FlCVeiculos_E") Else .FlCVeiculosE = String.Empty
                    If dr("FlCVeiculos_I") IsNot DBNull.Value Then .FlCVeiculosI = dr("FlCVeiculos_I") Else .FlCVeiculosI = String.Empty
                    ' This is one of three _U columns read here, with FlcCondEspecialPreco_U above
                    ' and FlmCaixaConferencia_U below. They sit by name among the four-column sets
                    ' rather than side by side, so a search for _U is the way to find all three.
                    If dr("FlEFaturamento_U") IsNot DBNull.Value Then .FlEFaturamentoU = dr("FlEFaturamento_U") Else .FlEFaturamentoU = String.Empty
                    If dr("FlEFecDiario_A") IsNot DBNull.Value Then .FlEFecDiarioA = dr("FlEFecDiario_A") Else .FlEFecDiarioA = String.Empty
                    If dr("FlEFecDiario_C") IsNot DBNull.Value Then .FlEFecDiarioC = dr("FlEFecDiario_C") Else .FlEFecDiarioC = String.Empty
                    If dr("FlEFecDiario_E") IsNot DBNull.Value Then .FlEFecDiarioE = dr("FlEFecDiario_E") Else .FlEFecDiarioE = String.Empty
                    If dr("FlEFecDiario_I") IsNot DBNull.Value Then .FlEFecDiarioI = dr("FlEFecDiario_I") Else .FlEFecDiarioI = String.Empty
                    If dr("FlmCaixaConferencia_U") IsNot DBNull.Value Then .FlmCaixaConferenciaU = dr("FlmCaixaConferencia_U") Else .FlmCaixaConferenciaU = String.Empty
                    If dr("FlMCobrancas_A") IsNot DBNull.Value Then .FlMCobrancasA = dr("FlMCobrancas_A") Else .FlMCobrancasA = String.Empty
                    If dr("FlMCobrancas_C") IsNot DBNull.Value Then .FlMCobrancasC = dr("FlMCobrancas_C") Else .FlMCobrancasC = String.Empty
                    If dr("FlMCobrancas_E") IsNot DBNull.Value Then .FlMCobrancasE = dr("FlMCobrancas_E") Else .FlMCobrancasE = String.Empty
                    If dr("FlMCobrancas_I") IsNot DBNull.Value Then .FlMCobrancasI = dr("FlMCobrancas_I") Else .FlMCobrancasI = String.Empty
                    If dr("FlMColetaDeSangria_A") IsNot DBNull.Value Then .FlMColetaDeSangriaA = dr("FlMColetaDeSangria_A") Else .FlMColetaDeSangriaA = String.Empty
                    If dr("FlMColetaDeSangria_C") IsNot DBNull.Value Then .FlMColetaDeSangriaC = dr("FlMColetaDeSangria_C") Else .FlMColetaDeSangriaC = String.Empty
                    If dr("FlMColetaDeSangria_E") IsNot DBNull.Value Then .FlMColetaDeSangriaE = dr("FlMColetaDeSangria_E") Else .FlMColetaDeSangriaE = String.Empty
                    If dr("FlMColetaDeSangria_I") IsNot DBNull.Value Then .FlMColetaDeSangriaI = dr("FlMColetaDeSangria_I") Else .FlMColetaDeSangriaI = String.Empty
                    If dr("FlMConCor_A") IsNot DBNull.Value Then .FlMConCorA = dr("FlMConCor_A") Else .FlMConCorA = String.Empty
                    If dr("FlMConCor_C") IsNot DBNull.Value Then .FlMConCorC = dr("FlMConCor_C") Else .FlMConCorC = String.Empty
                    If dr("FlMConCor_E") IsNot DBNull.Value Then .FlMConCorE = dr("FlMConCor_E") Else .FlMConCorE = String.Empty
                    If dr("FlMConCor_I") IsNot DBNull.Value Then .FlMConCorI = dr("FlMConCor_I") Else .FlMConCorI = String.Empty
                    If dr("FlMConferenciaDeColetaDeSangria_A") IsNot DBNull.Value Then .FlMConferenciaDeColetaDeSangriaA = dr("FlMConferenciaDeColetaDeSangria_A") Else .FlMConferenciaDeColetaDeSangriaA = String.Empty
                    If dr("FlMConferenciaDeColetaDeSangria_C") IsNot DBNull.Value Then .FlMConferenciaDeColetaDeSangriaC = dr("FlMConferenciaDeColetaDeSangria_C") Else .FlMConferenciaDeColetaDeSangriaC = String.Empty
                    If dr("FlMConferenciaDeColetaDeSangria_E") IsNot DBNull.Value Then .FlMConferenciaDeColetaDeSangriaE = dr("FlMConferenciaDeColetaDeSangria_E") Else .FlMConferenciaDeColetaDeSangriaE = String.Empty
                    If dr("FlMConferenciaDeColetaDeSangria_I") IsNot DBNull.Value Then .FlMConferenciaDeColetaDeSangriaI = dr("FlMConferenciaDeColetaDeSangria_I") Else .FlMConferenciaDeColetaDeSangriaI = String.Empty
                    If dr("FlMConPag_A") IsNot DBNull.Value Then .FlMConPagA = dr("FlMConPag_A") Else .FlMConPagA = String.Empty
                    If dr("FlMConPag_C") IsNot DBNull.Value Then .FlMConPagC = dr("FlMConPag_C") Else .FlMConPagC = String.Empty
                    If dr("FlMConPag_E") IsNot DBNull.Value Then .FlMConPagE = dr("FlMConPag_E") Else .FlMConPagE = String.Empty
                    If dr("FlMConPag_I") IsNot DBNull.Value Then .FlMConPagI = dr("FlMConPag_I") Else .FlMConPagI = String.Empty
                    ' The FlMContasAPagar set and FlPermitidoRelContasAPagar further down come
                    ' from different columns into different properties. Filling one tells nothing
                    ' about the other, and a user can hold the report flag while all four
                    ' FlMContasAPagar properties are String.Empty.
                    If dr("FlMContasAPagar_A") IsNot DBNull.Value Then .FlMContasAPagarA = dr("FlMContasAPagar_A") Else .FlMContasAPagarA = String.Empty
                    If dr("FlMContasAPagar_C") IsNot DBNull.Value Then .FlMContasAPagarC = dr("FlMContasAPagar_C") Else .FlMContasAPagarC = String.Empty
                    If dr("FlMContasAPagar_E") IsNot DBNull.Value Then .FlMContasAPagarE = dr("FlMContasAPagar_E") Else .FlMContasAPagarE = String.Empty
                    If dr("FlMContasAPagar_I") IsNot DBNull.Value Then .FlMContasAPagarI = dr("FlMContasAPagar_I") Else .FlMContasAPagarI = String.Empty
                    If dr("FlMContasReceberLibJuros_I") IsNot DBNull.Value Then .FlMContasReceberLibJurosI = dr("FlMContasReceberLibJuros_I") Else .FlMContasReceberLibJurosI = String.Empty
                    If dr("FlMCupomFiscal_A") IsNot DBNull.Value Then .FlMCupomFiscalA = dr("FlMCupomFiscal_A") Else .FlMCupomFiscalA = String.Empty
                    If dr("FlMCupomFiscal_C") IsNot DBNull.Value Then .FlMCupomFiscalC = dr("FlMCupomFiscal_C") Else .FlMCupomFiscalC = String.Empty
                    If dr("FlMCupomFiscal_E") IsNot DBNull.Value Then .FlMCupomFiscalE = dr("FlMCupomFiscal_E") Else .FlMCupomFiscalE = String.Empty
                    If dr("FlMCupomFiscal_I") IsNot DBNull.Value Then .FlMCupomFiscalI = dr("FlMCupomFiscal_I") Else .FlMCupomFiscalI = String.Empty
                    If dr("FlMDespesas_A") IsNot DBNull.Value Then .FlMDespesasA = dr("FlMDespesas_A") Else .FlMDespesasA = String.Empty
                    If dr("FlMDespesas_C") IsNot DBNull.Value Then .FlMDespesasC = dr("FlMDespesas_C") Else .FlMDespesasC = String.Empty
                    If dr("FlMDespesas_E") IsNot DBNull.Value Then .FlMDespesasE = dr("FlMDespesas_E") Else .FlMDespesasE = String.Empty
                    If dr("FlMDespesas_I") IsNot DBNull.Value Then .FlMDespesasI = dr("FlMDespesas_I") Else .FlMDespesasI = String.Empty
                    If dr("FlMEmprestimo_A") IsNot DBNull.Value Then .FlMEmprestimoA = dr("FlMEmprestimo_A") Else .FlMEmprestimoA = String.Empty
                    If dr("FlMEmprestimo_C") IsNot DBNull.Value Then .FlMEmprestimoC = dr("FlMEmprestimo_C") Else .FlMEmprestimoC = String.Empty
                    If dr("FlMEmprestimo_E") IsNot DBNull.Value Then .FlMEmprestimoE = dr("FlMEmprestimo_E") Else .FlMEmprestimoE = String.Empty
                    If dr("FlMEmprestimo_I") IsNot DBNull.Value Then .FlMEmprestimoI = dr("FlMEmprestimo_I") Else .FlMEmprestimoI = String.Empty
                    If dr("FlMFecCai_A") IsNot DBNull.Value Then .FlMFecCaiA = dr("FlMFecCai_A") Else .FlMFecCaiA = String.Empty
                    If dr("FlMFecCai_C") IsNot DBNull.Value Then .FlMFecCaiC = dr("FlMFecCai_C") Else .FlMFecCaiC = String.Empty
                    If dr("FlMFecCai_E") IsNot DBNull.Value Then .FlMFecCaiE = dr("FlMFecCai_E") Else .FlMFecCaiE = String.Empty
                    If dr("FlMFecCai_I") IsNot DBNull.Value Then .FlMFecCaiI = dr("FlMFecCai_I") Else .FlMFecCaiI = String.Empty
                    If dr("FlMInventarioDeEstoque_A") IsNot DBNull.Value Then .FlMInventarioDeEstoqueA = dr("FlMInventarioDeEstoque_A") Else .FlMInventarioDeEstoqueA = String.Empty
                    If dr("FlMInventarioDeEstoque_C") IsNot DBNull.Value Then .FlMInventarioDeEstoqueC = dr("FlMInventarioDeEstoque_C") Else .FlMInventarioDeEstoqueC = String.Empty
                    If dr("FlMInventarioDeEstoque_E") IsNot DBNull.Value Then .FlMInventarioDeEstoqueE = dr("FlMInventarioDeEstoque_E") Else .FlMInventarioDeEstoqueE = String.Empty
                    If dr("FlMInventarioDeEstoque_I") IsNot DBNull.Value Then .FlMInventarioDeEstoqueI = dr("FlMInventarioDeEstoque_I") Else .FlMInventarioDeEstoqueI = String.Empty
                    If dr("FlMLanBan_A") IsNot DBNull.Value Then .FlMLanBanA = dr("FlMLanBan_A") Else .FlMLanBanA = String.Empty
                    If dr("FlMLanBan_C") IsNot DBNull.Value Then .FlMLanBanC = dr("FlMLanBan_C") Else .FlMLanBanC = String.Empty
                    If dr("FlMLanBan_E") IsNot DBNull.Value Then .FlMLanBanE = dr("FlMLanBan_E") Else .FlMLanBanE = String.Empty
                    If dr("FlMLanBan_I") IsNot DBNull.Value Then .FlMLanBanI = dr("FlMLanBan_I") Else .FlMLanBanI = String.Empty
                    ' This column and its property carry no suffix.
                    If dr("FlMLiberarChequeRestricao") IsNot DBNull.Value Then .FlMLiberarChequeRestricao = dr("FlMLiberarChequeRestricao") Else .FlMLiberarChequeRestricao = String.Empty
                    If dr("FlMNotaEntrada_A") IsNot DBNull.Value Then .FlMNotaEntradaA = dr("FlMNotaEntrada_A") Else .FlMNotaEntradaA = String.Empty
                    If dr("FlMNotaEntrada_C") IsNot DBNull.Value Then .FlMNotaEntradaC = dr("FlMNotaEntrada_C") Else .FlMNotaEntradaC = String.Empty
                    If dr("FlMNotaEntrada_E") IsNot DBNull.Value Then .FlMNotaEntradaE = dr("FlMNotaEntrada_E") Else .FlMNotaEntradaE = String.Empty
                    If dr("FlMNotaEntrada_I") IsNot DBNull.Value Then .FlMNotaEntradaI = dr("FlMNotaEntrada_I") Else .FlMNotaEntradaI = String.Empty
                    If dr("FlMNotaSaida_A") IsNot DBNull.Value Then .FlMNotaSaidaA = dr("FlMNotaSaida_A") Else .FlMNotaSaidaA = String.Empty
                    If dr("FlMNotaSaida_C") IsNot DBNull.Value Then .FlMNotaSaidaC = dr("FlMNotaSaida_C") Else .FlMNotaSaidaC = String.Empty
                    If dr("FlMNotaSaida_E") IsNot DBNull.Value Then .FlMNotaSaidaE = dr("FlMNotaSaida_E") Else .FlMNotaSaidaE = String.Empty
                    If dr("FlMNotaSaida_I") IsNot DBNull.Value Then .FlMNotaSaidaI = dr("FlMNotaSaida_I") Else .FlMNotaSaidaI = String.Empty
                    If dr("FlMOS_A") IsNot DBNull.Value Then .FlMOSA = dr("FlMOS_A") Else .FlMOSA = String.Empty
                    If dr("FlMOS_C") IsNot DBNull.Value Then .FlMOSC = dr("FlMOS_C") Else .FlMOSC = String.Empty
                    If dr("FlMOS_E") IsNot DBNull.Value Then .FlMOSE = dr("FlMOS_E") Else .FlMOSE = String.Empty
                    If dr("FlMOS_I") IsNot DBNull.Value Then .FlMOSI = dr("FlMOS_I") Else .FlMOSI = String.Empty
                    ' FlMPagamentos is read only as its _I column, with no _A, _C or _E line, and
                    ' the same holds for FlMPosFin_I a few lines down. Only FlMPagamentosI and
                    ' FlMPosFinI are set for these two stems.
                    If dr("FlMPagamentos_I") IsNot DBNull.Value Then .FlMPagamentosI = dr("FlMPagamentos_I") Else .FlMPagamentosI = String.Empty
                    ' This defaults to 0, not to String.Empty like the neighbouring flags. A
                    ' change to this property's type has to change this default with it.
                    If dr("FlMPermitidoAfericoes") IsNot DBNull.Value Then .FlMPermitidoAfericoes = dr("FlMPermitidoAfericoes") Else .FlMPermitidoAfericoes = 0
                    If dr("FlMPosFin_I") IsNot DBNull.Value Then .FlMPosFinI = dr("FlMPosFin_I") Else .FlMPosFinI = String.Empty
                    If dr("FlMTraEst_A") IsNot DBNull.Value Then .FlMTraEstA = dr("FlMTraEst_A") Else .FlMTraEstA = String.Empty
                    If dr("FlMTraEst_C") IsNot DBNull.Value Then .FlMTraEstC = dr("FlMTraEst_C") Else .FlMTraEstC = String.Empty
                    If dr("FlMTraEst_E") IsNot DBNull.Value Then .FlMTraEstE = dr("FlMTraEst_E") Else .FlMTraEstE = String.Empty
                    If dr("FlMTraEst_I") IsNot DBNull.Value Then .FlMTraEstI = dr("FlMTraEst_I") Else .FlMTraEstI = String.Empty
                    ' The FlPermitidoRel columns are one per report, with no suffix. Null again
                    ' reads as String.Empty.
                    If dr("FlPermitidoRelAbastecimentos") IsNot DBNull.Value Then .FlPermitidoRelAbastecimentos = dr("FlPermitidoRelAbastecimentos") Else .FlPermitidoRelAbastecimentos = String.Empty
                    ' FlPermitidoRelAfericoes is a separate column from FlMPermitidoAfericoes
                    ' above, and its null default is String.Empty, not the 0 used there. Code that
                    ' reads both should not expect the same empty value.
                    If dr("FlPermitidoRelAfericoes") IsNot DBNull.Value Then .FlPermitidoRelAfericoes = dr("FlPermitidoRelAfericoes") Else .FlPermitidoRelAfericoes = String.Empty
                    If dr("FlPermitidoRelCaixaGeral") IsNot DBNull.Value Then .FlPermitidoRelCaixaGeral = dr("FlPermitidoRelCaixaGeral") Else .FlPermitidoRelCaixaGeral = String.Empty
                    If dr("FlPermitidoRelCaixasVendasRecebimentos") IsNot DBNull.Value Then .FlPermitidoRelCaixasVendasRecebimentos = dr("FlPermitidoRelCaixasVendasRecebimentos") Else .FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                    If dr("FlPermitidoRelCapitalDeGiro") IsNot DBNull.Value Then .FlPermitidoRelCapitalDeGiro = dr("FlPermitidoRelCapitalDeGiro") Else .FlPermitidoRelCapitalDeGiro = String.Empty
                    If dr("FlPermitidoRelCheques") IsNot DBNull.Value Then .FlPermitidoRelCheques = dr("FlPermitidoRelCheques") Else .FlPermitidoRelCheques = String.Empty
                    If dr("FlPermitidoRelClientes") IsNot DBNull.Value Then .FlPermitidoRelClientes = dr("FlPermitidoRelClientes") Else .FlPermitidoRelClientes = String.Empty
                    If dr("FlPermitidoRelCompras") IsNot DBNull.Value Then .FlPermitidoRelCompras = dr("FlPermitidoRelCompras") Else .FlPermitidoRelCompras = String.Empty
                    If dr("FlPermitidoRelConciliacaoDosTanques") IsNot DBNull.Value Then .FlPermitidoRelConciliacaoDosTanques = dr("FlPermitidoRelConciliacaoDosTanques") Else .FlPermitidoRelConciliacaoDosTanques = String.Empty
                    If dr("FlPermitidoRelContasAPagar") IsNot DBNull.Value Then .FlPermitidoRelContasAPagar = dr("FlPermitidoRelContasAPagar") Else .FlPermitidoRelContasAPagar = String.Empty
                    If dr("FlPermitidoRelContasAReceber") IsNot DBNull.Value Then .FlPermitidoRelContasAReceber = dr("FlPermitidoRelContasAReceber") Else .FlPermitidoRelContasAReceber = String.Empty
                    If dr("FlPermitidoRelControleDeentradas") IsNot DBNull.Value Then .FlPermitidoRelControleDeentradas = dr("FlPermitidoRelControleDeentradas") Else .FlPermitidoRelControleDeentradas = String.Empty
                    If dr("FlPermitidoRelCuponsFiscais") IsNot DBNull.Value Then .FlPermitidoRelCuponsFiscais = dr("FlPermitidoRelCuponsFiscais") Else .FlPermitidoRelCuponsFiscais = String.Empty
                    If dr("FlPermitidoRelDespesas") IsNot DBNull.Value Then .FlPermitidoRelDespesas = dr("FlPermitidoRelDespesas") Else .FlPermitidoRelDespesas = String.Empty
                    If dr("FlPermitidoRelEstoque") IsNot DBNull.Value Then .FlPermitidoRelEstoque = dr("FlPermitidoRelEstoque") Else .FlPermitidoRelEstoque = String.Empty
                    If dr("FlPermitidoRelEstoqueDeCombustiveis") IsNot DBNull.Value Then .FlPermitidoRelEstoqueDeCombustiveis = dr("FlPermitidoRelEstoqueDeCombustiveis") Else .FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                    If dr("FlPermitidoRelFaturamento") IsNot DBNull.Value Then .FlPermitidoRelFaturamento = dr("FlPermitidoRelFaturamento") Else .FlPermitidoRelFaturamento = String.Empty
                    If dr("FlPermitidoRelHistoricoPrecosCombustiveis") IsNot DBNull.Value Then .FlPermitidoRelHistoricoPrecosCombustiveis = dr("FlPermitidoRelHistoricoPrecosCombustiveis") Else .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                    If dr("FlPermitidoRelInadimplencia") IsNot DBNull.Value Then .FlPermitidoRelInadimplencia = dr("FlPermitidoRelInadimplencia") Else .FlPermitidoRelInadimplencia = String.Empty
                    If dr("FlPermitidoRelLMC") IsNot DBNull.Value Then .FlPermitidoRelLMC = dr("FlPermitidoRelLMC") Else .FlPermitidoRelLMC = String.Empty
                    If dr("FlPermitidoRelMovimentoDeCombustiveis") IsNot DBNull.Value Then .FlPermitidoRelMovimentoDeCombustiveis = dr("FlPermitidoRelMovimentoDeCombustiveis") Else .FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                    If dr("FlPermitidoRelNotasDeEntrada") IsNot DBNull.Value Then .FlPermitidoRelNotasDeEntrada = dr("FlPermitidoRelNotasDeEntrada") Else .FlPermitidoRelNotasDeEntrada = String.Empty
                    If dr("FlPermitidoRelNotasDeSaida") IsNot DBNull.Value Then .FlPermitidoRelNotasDeSaida = dr("FlPermitidoRelNotasDeSaida") Else .FlPermitidoRelNotasDeSaida = String.Empty
                    If dr("FlPermitidoRelPagamentos") IsNot DBNull.Value Then .FlPermitidoRelPagamentos = dr("FlPermitidoRelPagamentos") Else .FlPermitidoRelPagamentos = String.Empty
                    If dr("FlPermitidoRelPrecoNegociado") IsNot DBNull.Value Then .FlPermitidoRelPrecoNegociado = dr("FlPermitidoRelPrecoNegociado") Else .FlPermitidoRelPrecoNegociado = String.Empty
                    If dr("FlPermitidoRelPrecos") IsNot DBNull.Value Then .FlPermitidoRelPrecos = dr("FlPermitidoRelPrecos") Else .FlPermitidoRelPrecos = String.Empty
                    If dr("FlPermitidoRelPrecoVendaMargem") IsNot DBNull.Value Then .FlPermitidoRelPrecoVendaMargem = dr("FlPermitidoRelPrecoVendaMargem") Else .FlPermitidoRelPrecoVendaMargem = String.Empty
                    If dr("FlPermitidoRelRecebimentoVendas") IsNot DBNull.Value Then .FlPermitidoRelRecebimentoVendas = dr("FlPermitidoRelRecebimentoVendas") Else .FlPermitidoRelRecebimentoVendas = String.Empty
                    If dr("FlPermitidoRelSugestaoDeCompra") IsNot DBNull.Value Then .FlPermitidoRelSugestaoDeCompra = dr("FlPermitidoRelSugestaoDeCompra") Else .FlPermitidoRelSugestaoDeCompra = String.Empty
                    If dr("FlPermitidoRelVeiculos") IsNot DBNull.Value Then .FlPermitidoRelVeiculos = dr("FlPermitidoRelVeiculos") Else .FlPermitidoRelVeiculos = String.Empty
                    If dr("FlPermitidoRelVendas") IsNot DBNull.Value Then .FlPermitidoRelVendas = dr("FlPermitidoRelVendas") Else .FlPermitidoRelVendas = String.Empty
                    ' FlRBalancete_I is the only column here with the FlR prefix, and only its _I
                    ' column is read. It is the last of the Fl columns before the Ic_ block.
                    If dr("FlRBalancete_I") IsNot DBNull.Value Then .FlRBalanceteI = dr("FlRBalancete_I") Else .FlRBalanceteI = String.Empty
                    ' The Ic_ columns that follow mostly map null to String.Empty. The lines noted
                    ' below use False or 0 instead, and those defaults must stay in step with
                    ' their properties.
                    If dr("Ic_AlterarCaixaGeral") IsNot DBNull.Value Then .IcAlterarCaixaGeral = dr("Ic_AlterarCaixaGeral") Else .IcAlterarCaixaGeral = String.Empty
                    ' The eight lines from Ic_AlterarCaixaGeral to Ic_IncluirCartaFrete give the
                    ' same four actions, Alterar, Consultar, Excluir and Incluir, for two
                    ' subjects. They do it with words in the names rather than the _A, _C, _E and
                    ' _I suffixes. Each is its own column and property, and a null in any one
                    ' becomes String.Empty alone.
                    If dr("Ic_AlterarCartaFrete") IsNot DBNull.Value Then .IcAlterarCartaFrete = dr("Ic_AlterarCartaFrete") Else .IcAlterarCartaFrete = String.Empty
                    If dr("Ic_ConsultarCaixaGeral") IsNot DBNull.Value Then .IcConsultarCaixaGeral = dr("Ic_ConsultarCaixaGeral") Else .IcConsultarCaixaGeral = String.Empty
                    If dr("Ic_ConsultarCartaFrete") IsNot DBNull.Value Then .IcConsultarCartaFrete = dr("Ic_ConsultarCartaFrete") Else .IcConsultarCartaFrete = String.Empty
                    ' Ic_DefinirLimiteCredito stands alone. It is a different column from
                    ' FlCClienteLibCreditoI and FlCLiberarLimiteCreditoAcimaValorPadraoI above,
                    ' and each has its own null-to-String.Empty default.
                    If dr("Ic_DefinirLimiteCredito") IsNot DBNull.Value Then .IcDefinirLimiteCredito = dr("Ic_DefinirLimiteCredito") Else .IcDefinirLimiteCredito = String.Empty
                    If dr("Ic_ExcluirCaixaGeral") IsNot DBNull.Value Then .IcExcluirCaixaGeral = dr("Ic_ExcluirCaixaGeral") Else .IcExcluirCaixaGeral = String.Empty
                    If dr("Ic_ExcluirCartaFrete") IsNot DBNull.Value Then .IcExcluirCartaFrete = dr("Ic_ExcluirCartaFrete") Else .IcExcluirCartaFrete = String.Empty
                    If dr("Ic_IncluirCaixaGeral") IsNot DBNull.Value Then .IcIncluirCaixaGeral = dr("Ic_IncluirCaixaGeral") Else .IcIncluirCaixaGeral = String.Empty
                    If dr("Ic_IncluirCartaFrete") IsNot DBNull.Value Then .IcIncluirCartaFrete = dr("Ic_IncluirCartaFrete") Else .IcIncluirCartaFrete = String.Empty
                    ' Null reads as False here, unlike the String.Empty of the Ic_ lines around
                    ' it.
                    If dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") Else .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                    ' Conciliar and Desconciliar are read as separate columns for both Banco and
                    ' CaixaGeral. Filling IcPermitidoConciliarBanco does not fill
                    ' IcPermitidoDesconciliarBanco, and a null in one leaves the other as stored.
                    If dr("Ic_PermitidoConciliarBanco") IsNot DBNull.Value Then .IcPermitidoConciliarBanco = dr("Ic_PermitidoConciliarBanco") Else .IcPermitidoConciliarBanco = String.Empty
                    If dr("Ic_PermitidoConciliarCaixaGeral") IsNot DBNull.Value Then .IcPermitidoConciliarCaixaGeral = dr("Ic_PermitidoConciliarCaixaGeral") Else .IcPermitidoConciliarCaixaGeral = String.Empty
                    If dr("Ic_PermitidoCorrigirValorDasSangrias") IsNot DBNull.Value Then .IcPermitidoCorrigirValorDasSangrias = dr("Ic_PermitidoCorrigirValorDasSangrias") Else .IcPermitidoCorrigirValorDasSangrias = String.Empty
                    If dr("Ic_PermitidoDesconciliarBanco") IsNot DBNull.Value Then .IcPermitidoDesconciliarBanco = dr("Ic_PermitidoDesconciliarBanco") Else .IcPermitidoDesconciliarBanco = String.Empty
                    If dr("Ic_PermitidoDesconciliarCaixaGeral") IsNot DBNull.Value Then .IcPermitidoDesconciliarCaixaGeral = dr("Ic_PermitidoDesconciliarCaixaGeral") Else .IcPermitidoDesconciliarCaixaGeral = String.Empty
                    If dr("Ic_PermitidoVisualizarEstoqueNoInventario") IsNot DBNull.Value Then .IcPermitidoVisualizarEstoqueNoInventario = dr("Ic_PermitidoVisualizarEstoqueNoInventario") Else .IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                    ' The column names mix two spellings, Permitir here and Permitido in
                    ' Ic_PermitidoConciliarBanco above. The string in dr(...) and the property
                    ' name must each keep the exact spelling used for that column, or the lookup
                    ' or the compile fails.
                    If dr("Ic_PermitirConciliarTanques") IsNot DBNull.Value Then .IcPermitirConciliarTanques = dr("Ic_PermitirConciliarTanques") Else .IcPermitirConciliarTanques = String.Empty
                    If dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") IsNot DBNull.Value Then .IcPermitirLancarOutrosDebitosEOutrosCreditos = dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") Else .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                    ' This is the last String.Empty default before a run of other defaults. From
                    ' the next line to Tx_MaximoDescontoItemCF the defaults are 0, False,
                    ' String.Empty, 0, Decimal.Zero and Decimal.Zero. A line copied from here as a
                    ' template needs its default changed to suit its property.
                    If dr("Ic_PermitirTransferirEmbalagem") IsNot DBNull.Value Then .IcPermitirTransferirEmbalagem = dr("Ic_PermitirTransferirEmbalagem") Else .IcPermitirTransferirEmbalagem = String.Empty
                    ' Null reads as 0 here, not String.Empty.
                    If dr("Ic_PermitirVerAbastecimentoOutrosNoPDV") IsNot DBNull.Value Then .IcPermitirVerAbastecimentoOutrosNoPDV = dr("Ic_PermitirVerAbastecimentoOutrosNoPDV") Else .IcPermitirVerAbastecimentoOutrosNoPDV = 0
                    ' Null reads as False here.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    ' A null user name reads as String.Empty, not Nothing.
                    If dr("Nm_Usuario") IsNot DBNull.Value Then .NmUsuario = dr("Nm_Usuario") Else .NmUsuario = String.Empty
                    ' A null access level reads as 0. Any comparison against a level then sees 0
                    ' rather than an error.
                    If dr("No_NivelAcessoUsuario") IsNot DBNull.Value Then .NoNivelAcessoUsuario = dr("No_NivelAcessoUsuario") Else .NoNivelAcessoUsuario = 0
                    ' A null maximum discount reads as Decimal.Zero, so the object carries a
                    ' maximum of zero for that user.
                    If dr("Tx_MaximoDescontoCF") IsNot DBNull.Value Then .TxMaximoDescontoCF = dr("Tx_MaximoDescontoCF") Else .TxMaximoDescontoCF = Decimal.Zero
                    ' Same rule as the line above: a null per-item maximum reads as Decimal.Zero.
                    If dr("Tx_MaximoDescontoItemCF") IsNot DBNull.Value Then .TxMaximoDescontoItemCF = dr("Tx_MaximoDescontoItemCF") Else .TxMaximoDescontoItemCF = Decimal.Zero
                    ' Nm_Funcionario comes from the same result set as the user columns, and reads
                    ' as String.Empty when null.
                    If dr("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = dr("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    ' From Nm_Funcionario on, the lines no longer follow the alphabetical order
                    ' used above, and related columns are not always adjacent. To find whether a
                    ' column is read, search for its name rather than looking for its alphabetical
                    ' place.
                    If dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") IsNot DBNull.Value Then .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") Else .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
                    ' The FlMEntregador set appears in the order C, E, I, A, and the Ic_ sets from
                    ' Ic_RegraPontuacao to Ic_Brinde appear as I, A, C, E. Each line reads its own
                    ' column into its own property, so the order within a set does not change the
                    ' result.
                    If dr("FlMEntregador_C") IsNot DBNull.Value Then .FlMEntregadorC = dr("FlMEntregador_C") Else .FlMEntregadorC = String.Empty
                    If dr("FlMEntregador_E") IsNot DBNull.Value Then .FlMEntregadorE = dr("FlMEntregador_E") Else .FlMEntregadorE = String.Empty
                    If dr("FlMEntregador_I") IsNot DBNull.Value Then .FlMEntregadorI = dr("FlMEntregador_I") Else .FlMEntregadorI = String.Empty
                    If dr("FlMEntregador_A") IsNot DBNull.Value Then .FlMEntregadorA = dr("FlMEntregador_A") Else .FlMEntregadorA = String.Empty
                    If dr("Ic_AndamentoPedido") IsNot DBNull.Value Then .IcAndamentoPedido = dr("Ic_AndamentoPedido") Else .IcAndamentoPedido = String.Empty
                    If dr("Ic_ParametroFidelidade") IsNot DBNull.Value Then .IcParametroFidelidade = dr("Ic_ParametroFidelidade") Else .IcParametroFidelidade = String.Empty
                    ' Ic_ columns with a suffix follow the same naming rule as the Fl sets, with
                    ' both underscores removed. Ic_RegraPontuacao_I becomes IcRegraPontuacaoI, and
                    ' Ic_RegraPontuacao_A becomes IcRegraPontuacaoA.
                    If dr("Ic_RegraPontuacao_I") IsNot DBNull.Value Then .IcRegraPontuacaoI = dr("Ic_RegraPontuacao_I") Else .IcRegraPontuacaoI = String.Empty
                    If dr("Ic_RegraPontuacao_A") IsNot DBNull.Value Then .IcRegraPontuacaoA = dr("Ic_RegraPontuacao_A") Else .IcRegraPontuacaoA = String.Empty
                    If dr("Ic_RegraPontuacao_C") IsNot DBNull.Value Then .IcRegraPontuacaoC = dr("Ic_RegraPontuacao_C") Else .IcRegraPontuacaoC = String.Empty
                    If dr("Ic_RegraPontuacao_E") IsNot DBNull.Value Then .IcRegraPontuacaoE = dr("Ic_RegraPontuacao_E") Else .IcRegraPontuacaoE = String.Empty
                    If dr("Ic_ClienteFidelidade_I") IsNot DBNull.Value Then .IcClienteFidelidadeI = dr("Ic_ClienteFidelidade_I") Else .IcClienteFidelidadeI = String.Empty
                    If dr("Ic_ClienteFidelidade_A") IsNot DBNull.Value Then .IcClienteFidelidadeA = dr("Ic_ClienteFidelidade_A") Else .IcClienteFidelidadeA = String.Empty
                    If dr("Ic_ClienteFidelidade_C") IsNot DBNull.Value Then .IcClienteFidelidadeC = dr("Ic_ClienteFidelidade_C") Else .IcClienteFidelidadeC = String.Empty
                    If dr("Ic_ClienteFidelidade_E") IsNot DBNull.Value Then .IcClienteFidelidadeE = dr("Ic_ClienteFidelidade_E") Else .IcClienteFidelidadeE = String.Empty
                    If dr("Ic_EtiquetaRFID_I") IsNot DBNull.Value Then .IcEtiquetaRFIDI = dr("Ic_EtiquetaRFID_I") Else .IcEtiquetaRFIDI = String.Empty
                    If dr("Ic_EtiquetaRFID_A") IsNot DBNull.Value Then .IcEtiquetaRFIDA = dr("Ic_EtiquetaRFID_A") Else .IcEtiquetaRFIDA = String.Empty
                    If dr("Ic_EtiquetaRFID_C") IsNot DBNull.Value Then .IcEtiquetaRFIDC = dr("Ic_EtiquetaRFID_C") Else .IcEtiquetaRFIDC = String.Empty
                    If dr("Ic_EtiquetaRFID_E") IsNot DBNull.Value Then .IcEtiquetaRFIDE = dr("Ic_EtiquetaRFID_E") Else .IcEtiquetaRFIDE = String.Empty
                    If dr("Ic_PontosFidelidade_I") IsNot DBNull.Value Then .IcPontosFidelidadeI = dr("Ic_PontosFidelidade_I") Else .IcPontosFidelidadeI = String.Empty
                    If dr("Ic_PontosFidelidade_A") IsNot DBNull.Value Then .IcPontosFidelidadeA = dr("Ic_PontosFidelidade_A") Else .IcPontosFidelidadeA = String.Empty
                    If dr("Ic_PontosFidelidade_C") IsNot DBNull.Value Then .IcPontosFidelidadeC = dr("Ic_PontosFidelidade_C") Else .IcPontosFidelidadeC = String.Empty
                    If dr("Ic_PontosFidelidade_E") IsNot DBNull.Value Then .IcPontosFidelidadeE = dr("Ic_PontosFidelidade_E") Else .IcPontosFidelidadeE = String.Empty
                    If dr("Ic_ResgateFidelidade_I") IsNot DBNull.Value Then .IcResgateFidelidadeI = dr("Ic_ResgateFidelidade_I") Else .IcResgateFidelidadeI = String.Empty
                    If dr("Ic_ResgateFidelidade_A") IsNot DBNull.Value Then .IcResgateFidelidadeA = dr("Ic_ResgateFidelidade_A") Else .IcResgateFidelidadeA = String.Empty
                    If dr("Ic_ResgateFidelidade_C") IsNot DBNull.Value Then .IcResgateFidelidadeC = dr("Ic_ResgateFidelidade_C") Else .IcResgateFidelidadeC = String.Empty
                    If dr("Ic_ResgateFidelidade_E") IsNot DBNull.Value Then .IcResgateFidelidadeE = dr("Ic_ResgateFidelidade_E") Else .IcResgateFidelidadeE = String.Empty
                    If dr("Ic_Brinde_I") IsNot DBNull.Value Then .IcBrindeI = dr("Ic_Brinde_I") Else .IcBrindeI = String.Empty
                    If dr("Ic_Brinde_A") IsNot DBNull.Value Then .IcBrindeA = dr("Ic_Brinde_A") Else .IcBrindeA = String.Empty
                    If dr("Ic_Brinde_C") IsNot DBNull.Value Then .IcBrindeC = dr("Ic_Brinde_C") Else .IcBrindeC = String.Empty
                    If dr("Ic_Brinde_E") IsNot DBNull.Value Then .IcBrindeE = dr("Ic_Brinde_E") Else .IcBrindeE = String.Empty
                    ' Ds_VariavelDeAmbiente is a Ds_ column like Ds_CriptoSenha, not an Fl or Ic
                    ' flag, yet it follows the same null-to-String.Empty rule. It is only stored
                    ' on the object; this method does not read or apply it.
                    If dr("Ds_VariavelDeAmbiente") IsNot DBNull.Value Then .DsVariavelDeAmbiente = dr("Ds_VariavelDeAmbiente") Else .DsVariavelDeAmbiente = String.Empty
                    ' Several Ic_ columns from here on are read only with _C, with no _A, _E or _I
                    ' partner. These are Ic_Abastecimento_C, Ic_Estoque_C, Ic_Haver_C,
                    ' Ic_Inadimplencia_C, Ic_MovimentoCombustivel_C, Ic_Pagamento_C, Ic_Preco_C,
                    ' Ic_Recebimento_C and Ic_Resultado_C.
                    If dr("Ic_Abastecimento_C") IsNot DBNull.Value Then .IcAbastecimentoC = dr("Ic_Abastecimento_C") Else .IcAbastecimentoC = String.Empty
                    If dr("Ic_Adquirente_A") IsNot DBNull.Value Then .IcAdquirenteA = dr("Ic_Adquirente_A") Else .IcAdquirenteA = String.Empty
                    If dr("Ic_Adquirente_C") IsNot DBNull.Value Then .IcAdquirenteC = dr("Ic_Adquirente_C") Else .IcAdquirenteC = String.Empty
                    If dr("Ic_Adquirente_E") IsNot DBNull.Value Then .IcAdquirenteE = dr("Ic_Adquirente_E") Else .IcAdquirenteE = String.Empty
                    If dr("Ic_Adquirente_I") IsNot DBNull.Value Then .IcAdquirenteI = dr("Ic_Adquirente_I") Else .IcAdquirenteI = String.Empty
                    If dr("Ic_ChequeTroco_A") IsNot DBNull.Value Then .IcChequeTrocoA = dr("Ic_ChequeTroco_A") Else .IcChequeTrocoA = String.Empty
                    If dr("Ic_ChequeTroco_C") IsNot DBNull.Value Then .IcChequeTrocoC = dr("Ic_ChequeTroco_C") Else .IcChequeTrocoC = String.Empty
                    If dr("Ic_ChequeTroco_E") IsNot DBNull.Value Then .IcChequeTrocoE = dr("Ic_ChequeTroco_E") Else .IcChequeTrocoE = String.Empty
                    If dr("Ic_ChequeTroco_I") IsNot DBNull.Value Then .IcChequeTrocoI = dr("Ic_ChequeTroco_I") Else .IcChequeTrocoI = String.Empty
                    ' Ic_ConciliacaoCartao is read only as an _A and _C pair, as is
                    ' Ic_GradeComissao further down. Only those two properties are set for each
                    ' stem.
                    If dr("Ic_ConciliacaoCartao_A") IsNot DBNull.Value Then .IcConciliacaoCartaoA = dr("Ic_ConciliacaoCartao_A") Else .IcConciliacaoCartaoA = String.Empty
                    If dr("Ic_ConciliacaoCartao_C") IsNot DBNull.Value Then .IcConciliacaoCartaoC = dr("Ic_ConciliacaoCartao_C") Else .IcConciliacaoCartaoC = String.Empty
                    If dr("Ic_Ctrc_A") IsNot DBNull.Value Then .IcCtrcA = dr("Ic_Ctrc_A") Else .IcCtrcA = String.Empty
                    If dr("Ic_Ctrc_C") IsNot DBNull.Value Then .IcCtrcC = dr("Ic_Ctrc_C") Else .IcCtrcC = String.Empty
                    If dr("Ic_Ctrc_E") IsNot DBNull.Value Then .IcCtrcE = dr("Ic_Ctrc_E") Else .IcCtrcE = String.Empty
                    If dr("Ic_Ctrc_I") IsNot DBNull.Value Then .IcCtrcI = dr("Ic_Ctrc_I") Else .IcCtrcI = String.Empty
                    If dr("Ic_Deposito_A") IsNot DBNull.Value Then .IcDepositoA = dr("Ic_Deposito_A") Else .IcDepositoA = String.Empty
                    If dr("Ic_Deposito_C") IsNot DBNull.Value Then .IcDepositoC = dr("Ic_Deposito_C") Else .IcDepositoC = String.Empty
                    If dr("Ic_Deposito_E") IsNot DBNull.Value Then .IcDepositoE = dr("Ic_Deposito_E") Else .IcDepositoE = String.Empty
                    If dr("Ic_Deposito_I") IsNot DBNull.Value Then .IcDepositoI = dr("Ic_Deposito_I") Else .IcDepositoI = String.Empty
                    If dr("Ic_Estoque_C") IsNot DBNull.Value Then .IcEstoqueC = dr("Ic_Estoque_C") Else .IcEstoqueC = String.Empty
                    ' Ic_EventoFolhaPagamento and Ic_FolhaPagamento, read just below, are two
                    ' separate four-column sets with their own properties. A value in one set does
                    ' not appear in the other.
                    If dr("Ic_EventoFolhaPagamento_A") IsNot DBNull.Value Then .IcEventoFolhaPagamentoA = dr("Ic_EventoFolhaPagamento_A") Else .IcEventoFolhaPagamentoA = String.Empty
                    If dr("Ic_EventoFolhaPagamento_C") IsNot DBNull.Value Then .IcEventoFolhaPagamentoC = dr("Ic_EventoFolhaPagamento_C") Else .IcEventoFolhaPagamentoC = String.Empty
                    If dr("Ic_EventoFolhaPagamento_E") IsNot DBNull.Value Then .IcEventoFolhaPagamentoE = dr("Ic_EventoFolhaPagamento_E") Else .IcEventoFolhaPagamentoE = String.Empty
                    If dr("Ic_EventoFolhaPagamento_I") IsNot DBNull.Value Then .IcEventoFolhaPagamentoI = dr("Ic_EventoFolhaPagamento_I") Else .IcEventoFolhaPagamentoI = String.Empty
                    ' Ic_ExportacaoArquivoFiscal has no suffix, like
                    ' Ic_InformacoesGerenciaisEResultado below, so one column fills one property.
                    If dr("Ic_ExportacaoArquivoFiscal") IsNot DBNull.Value Then .IcExportacaoArquivoFiscal = dr("Ic_ExportacaoArquivoFiscal") Else .IcExportacaoArquivoFiscal = String.Empty
                    If dr("Ic_FolhaPagamento_A") IsNot DBNull.Value Then .IcFolhaPagamentoA = dr("Ic_FolhaPagamento_A") Else .IcFolhaPagamentoA = String.Empty
                    If dr("Ic_FolhaPagamento_C") IsNot DBNull.Value Then .IcFolhaPagamentoC = dr("Ic_FolhaPagamento_C") Else .IcFolhaPagamentoC = String.Empty
                    If dr("Ic_FolhaPagamento_E") IsNot DBNull.Value Then .IcFolhaPagamentoE = dr("Ic_FolhaPagamento_E") Else .IcFolhaPagamentoE = String.Empty
                    If dr("Ic_FolhaPagamento_I") IsNot DBNull.Value Then .IcFolhaPagamentoI = dr("Ic_FolhaPagamento_I") Else .IcFolhaPagamentoI = String.Empty
                    If dr("Ic_GradeComissao_A") IsNot DBNull.Value Then .IcGradeComissaoA = dr("Ic_GradeComissao_A") Else .IcGradeComissaoA = String.Empty
                    If dr("Ic_GradeComissao_C") IsNot DBNull.Value Then .IcGradeComissaoC = dr("Ic_GradeComissao_C") Else .IcGradeComissaoC = String.Empty
                    If dr("Ic_Haver_C") IsNot DBNull.Value Then .IcHaverC = dr("Ic_Haver_C") Else .IcHaverC = String.Empty
                    If dr("Ic_Inadimplencia_C") IsNot DBNull.Value Then .IcInadimplenciaC = dr("Ic_Inadimplencia_C") Else .IcInadimplenciaC = String.Empty
                    If dr("Ic_InformacoesGerenciaisEResultado") IsNot DBNull.Value Then .IcInformacoesGerenciaisEResultado = dr("Ic_InformacoesGerenciaisEResultado") Else .IcInformacoesGerenciaisEResultado = String.Empty
                    If dr("Ic_LancamentoPontoProgramaFidelidade_A") IsNot DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeA = dr("Ic_LancamentoPontoProgramaFidelidade_A") Else .IcLancamentoPontoProgramaFidelidadeA = String.Empty
                    If dr("Ic_LancamentoPontoProgramaFidelidade_C") IsNot DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeC = dr("Ic_LancamentoPontoProgramaFidelidade_C") Else .IcLancamentoPontoProgramaFidelidadeC = String.Empty
                    If dr("Ic_LancamentoPontoProgramaFidelidade_E") IsNot DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeE = dr("Ic_LancamentoPontoProgramaFidelidade_E") Else .IcLancamentoPontoProgramaFidelidadeE = String.Empty
                    If dr("Ic_LancamentoPontoProgramaFidelidade_I") IsNot DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeI = dr("Ic_LancamentoPontoProgramaFidelidade_I") Else .IcLancamentoPontoProgramaFidelidadeI = String.Empty
                    If dr("Ic_MovimentoCombustivel_C") IsNot DBNull.Value Then .IcMovimentoCombustivelC = dr("Ic_MovimentoCombustivel_C") Else .IcMovimentoCombustivelC = String.Empty
                    If dr("Ic_NegociacaoPreco_A") IsNot DBNull.Value Then .IcNegociacaoPrecoA = dr("Ic_NegociacaoPreco_A") Else .IcNegociacaoPrecoA = String.Empty
                    If dr("Ic_NegociacaoPreco_C") IsNot DBNull.Value Then .IcNegociacaoPrecoC = dr("Ic_NegociacaoPreco_C") Else .IcNegociacaoPrecoC = String.Empty
                    If dr("Ic_NegociacaoPreco_E") IsNot DBNull.Value Then .IcNegociacaoPrecoE = dr("Ic_NegociacaoPreco_E") Else .IcNegociacaoPrecoE = String.Empty
                    If dr("Ic_NegociacaoPreco_I") IsNot DBNull.Value Then .IcNegociacaoPrecoI = dr("Ic_NegociacaoPreco_I") Else .IcNegociacaoPrecoI = String.Empty
                    If dr("Ic_Pagamento_C") IsNot DBNull.Value Then .IcPagamentoC = dr("Ic_Pagamento_C") Else .IcPagamentoC = String.Empty
                    If dr("Ic_Preco_C") IsNot DBNull.Value Then .IcPrecoC = dr("Ic_Preco_C") Else .IcPrecoC = String.Empty
                    If dr("Ic_Recebimento_C") IsNot DBNull.Value Then .IcRecebimentoC = dr("Ic_Recebimento_C") Else .IcRecebimentoC = String.Empty
                    If dr("Ic_Receita_A") IsNot DBNull.Value Then .IcReceitaA = dr("Ic_Receita_A") Else .IcReceitaA = String.Empty
                    If dr("Ic_Receita_C") IsNot DBNull.Value Then .IcReceitaC = dr("Ic_Receita_C") Else .IcReceitaC = String.Empty
                    If dr("Ic_Receita_E") IsNot DBNull.Value Then .IcReceitaE = dr("Ic_Receita_E") Else .IcReceitaE = String.Empty
                    If dr("Ic_Receita_I") IsNot DBNull.Value Then .IcReceitaI = dr("Ic_Receita_I") Else .IcReceitaI = String.Empty
                    If dr("Ic_ResgateCheque_A") IsNot DBNull.Value Then .IcResgateChequeA = dr("Ic_ResgateCheque_A") Else .IcResgateChequeA = String.Empty
                    If dr("Ic_ResgateCheque_C") IsNot DBNull.Value Then .IcResgateChequeC = dr("Ic_ResgateCheque_C") Else .IcResgateChequeC = String.Empty
                    If dr("Ic_ResgateCheque_E") IsNot DBNull.Value Then .IcResgateChequeE = dr("Ic_ResgateCheque_E") Else .IcResgateChequeE = String.Empty
                    If dr("Ic_ResgateCheque_I") IsNot DBNull.Value Then .IcResgateChequeI = dr("Ic_ResgateCheque_I") Else .IcResgateChequeI = String.Empty
                    If dr("Ic_Resultado_C") IsNot DBNull.Value Then .IcResultadoC = dr("Ic_Resultado_C") Else .IcResultadoC = String.Empty
                    ' Ic_Saque is the last four-column set read. After it come the day count,
                    ' single Ic_ columns and finally No_CheckSum.
                    If dr("Ic_Saque_A") IsNot DBNull.Value Then .IcSaqueA = dr("Ic_Saque_A") Else .IcSaqueA = String.Empty
                    If dr("Ic_Saque_C") IsNot DBNull.Value Then .IcSaqueC = dr("Ic_Saque_C") Else .IcSaqueC = String.Empty
                    If dr("Ic_Saque_E") IsNot DBNull.Value Then .IcSaqueE = dr("Ic_Saque_E") Else .IcSaqueE = String.Empty
                    If dr("Ic_Saque_I") IsNot DBNull.Value Then .IcSaqueI = dr("Ic_Saque_I") Else .IcSaqueI = String.Empty
                    ' A null day count reads as 0.
                    If dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce") IsNot DBNull.Value Then .QtMaximoDiasPermitidoGerarNfeDeNfce = dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce") Else .QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                    ' The FechamentoCartao lines use the same four action words as the CaixaGeral
                    ' and CartaFrete columns, here in the order Incluir, Alterar, Consultar,
                    ' Excluir. Each is independent, with String.Empty for null.
                    If dr("Ic_IncluirFechamentoCartao") IsNot DBNull.Value Then .IcIncluirFechamentoCartao = dr("Ic_IncluirFechamentoCartao") Else .IcIncluirFechamentoCartao = String.Empty
                    If dr("Ic_AlterarFechamentoCartao") IsNot DBNull.Value Then .IcAlterarFechamentoCartao = dr("Ic_AlterarFechamentoCartao") Else .IcAlterarFechamentoCartao = String.Empty
                    If dr("Ic_ConsultarFechamentoCartao") IsNot DBNull.Value Then .IcConsultarFechamentoCartao = dr("Ic_ConsultarFechamentoCartao") Else .IcConsultarFechamentoCartao = String.Empty
                    If dr("Ic_ExcluirFechamentoCartao") IsNot DBNull.Value Then .IcExcluirFechamentoCartao = dr("Ic_ExcluirFechamentoCartao") Else .IcExcluirFechamentoCartao = String.Empty
                    ' Ic_ExcluirItemDeNfce, Ic_CancelarNfce and Ic_InutilizarNfce are three
                    ' independent columns. A null in any of them becomes String.Empty, unlike
                    ' QtMaximoDiasPermitidoGerarNfeDeNfce above, whose null reads as 0.
                    If dr("Ic_ExcluirItemDeNfce") IsNot DBNull.Value Then .IcExcluirItemDeNfce = dr("Ic_ExcluirItemDeNfce") Else .IcExcluirItemDeNfce = String.Empty
                    If dr("Ic_CancelarNfce") IsNot DBNull.Value Then .IcCancelarNfce = dr("Ic_CancelarNfce") Else .IcCancelarNfce = String.Empty
                    If dr("Ic_InutilizarNfce") IsNot DBNull.Value Then .IcInutilizarNfce = dr("Ic_InutilizarNfce") Else .IcInutilizarNfce = String.Empty
                    ' Columns the reader returns beyond those named in this block are never read.
                    ' Only names listed here reach the object, so the result set can carry extra
                    ' columns without any effect.
                    If dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") IsNot DBNull.Value Then .IcPermitidoInformarDataAberturaCaixaNoGerencial = dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") Else .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
                    ' NoCheckSum reads as 0 when null. It is copied as stored and not verified
                    ' here.
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            ' Any failure inside the Try goes back to the caller, including the permission refusal
            ' and a failed column read. Finally still closes the reader on the way out.
            Throw ex
        Finally
            ' The reader is Nothing when the permission check or the DAL call threw, so it is
            ' closed only if it was opened.
            If dr IsNot Nothing Then
                ' This runs on success, on no match and on error, so every path that opened the
                ' reader also closes it.
                dr.Close()
            End If
        End Try
        ' The result is Nothing when no row matched, so callers must test for it before use.
        Return bo
    End Function
End Class
