' Loads one user row, with its employee name and a long list of permission columns, into a new
' UsuarioBO for UsuarioBP. Obter first rejects a zero code, then gets a DAL from FabricaDeDados,
' opens the connection through the BDados member and checks Consultar access with
' _acessoPermitido. Only after that does it ask the DAL for a DbDataReader and copy the first row,
' column by column, into the new object. The same BDados object is used to open the connection, to
' run the query, to build the UsuarioBO and to close the connection, so those steps have to run in
' that order within one call. DbDataReader comes from the System.Data.Common import, and the
' exception type used for the permission refusal comes from the plugin namespace imported next.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Plugin

Partial Public Class UsuarioBP

#Region "Métodos da Classe"

    ''' <summary>
    ''' Returns the user identified by the pair (CdPessoaUsuaria, CdUsuario), with every permission
    ''' column copied into a new UsuarioBO. Returns Nothing when the query yields no row. Both
    ''' arguments are ByRef but are only read here, so the caller's variables keep their values. The
    ''' caller must hold Consultar permission; without it nothing is read from the user table.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As UsuarioBO
        ' A zero in either code is rejected before any connection is opened, so a missing key
        ' causes no database work. Only zero is checked. A negative code goes on to the query and,
        ' if it matches nothing, the method returns Nothing. Example: (15, 0) throws here, while
        ' (15, 3) goes ahead.
        If CdPessoaUsuaria = 0 OrElse CdUsuario = 0 Then
            ' This is a plain Exception, not an ErroGenericoException like the permission refusal
            ' below. A caller that catches only ErroGenericoException will not catch this case.
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If

        ' The DAL is obtained outside the Try. A failure here leaves no connection to close and
        ' does not reach the Finally block.
        Dim IDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL

        ' Both start as Nothing. The Finally block needs dr to be Nothing when the failure came
        ' before the query. bo stays Nothing as the result when no row is found.
        Dim dr As DbDataReader = Nothing
        ' bo is declared before the Try so that the Return after End Try can still see it. A
        ' variable declared inside the Try block would be out of scope at that Return.
        Dim bo As UsuarioBO = Nothing

        ' The whole read sits in this Try, including every column copy inside the With block. An
        ' error at any column therefore skips the Return, and the partly filled UsuarioBO is
        ' dropped instead of reaching the caller.
        Try
            ' Opened inside the Try, so every later exit, including a refused permission, passes
            ' through Finally and closes the connection.
            BDados.AbrirConexao()

            ' Checked after opening and before the query, so a caller without Consultar permission
            ' never gets a reader. At that point dr is still Nothing, and only the connection is
            ' closed.
            If Not _acessoPermitido("Consultar") Then
                ' Raised inside the Try, so it goes through the Catch and the Finally block before
                ' reaching the caller.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' This method owns the reader and closes it in Finally. It is not passed to the
            ' UsuarioBO or returned.
            dr = IDAL._obter(BDados, CdPessoaUsuaria, CdUsuario)
            ' Only the first row is read. If the pair matches no user, the block is skipped and
            ' the method returns Nothing. If the query yields more than one row, the extra rows
            ' are ignored.
            If dr.Read Then
                ' The object is built with the same BDados instance that served the query.
                bo = New UsuarioBO(BDados)
                ' With evaluates bo once, so each leading dot below sets a property on the object
                ' created just above. Bare names without a dot, such as CdPessoaUsuaria, still
                ' refer to the method's parameters and not to bo's properties.
                With bo
                    ' Every column follows the same pattern: a DBNull is replaced by a default
                    ' before assignment, because converting DBNull.Value to an Integer or a String
                    ' raises InvalidCastException. Non-null values are assigned as Object and
                    ' converted at run time to the property's type. A column whose value cannot
                    ' convert to that type fails here too. Each name must exist in the result set
                    ' the DAL returns, because looking up an unknown name on the reader throws
                    ' IndexOutOfRangeException. Code columns default to 0.
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        ' Each block calls dr with the same name twice, once for the DBNull test
                        ' and once for the value. Both calls read the current row, which stays the
                        ' same because Read is called only once. IsNot compares references, which
                        ' works because DBNull.Value is the single shared DBNull instance.
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        ' A row with no employee code stored yields CdFuncionario 0. Callers
                        ' therefore see 0, not Nothing, when the link is missing.
                        .CdFuncionario = 0
                    End If
                    ' The codes are read back from the row rather than copied from the arguments,
                    ' so the object carries whatever the query returned.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' Inside the With block the dotted name is the property on bo, while the
                        ' plain CdPessoaUsuaria is the ByRef argument. This assignment leaves the
                        ' argument untouched.
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        ' A 0 here can come only from a NULL column. Obter rejects 0 as input, so
                        ' passing this value straight back into Obter would raise the plain
                        ' Exception at the top of the method.
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Cd_Usuario") IsNot DBNull.Value Then
                        ' Example: a call with (15, 3) whose row holds Cd_Usuario 3 sets CdUsuario
                        ' to 3. The value is taken from the row, and it is never compared with the
                        ' argument.
                        .CdUsuario = dr("Cd_Usuario")
                    Else
                        ' As with CdPessoaUsuaria, a NULL gives 0, which Obter itself would refuse
                        ' as a lookup key.
                        .CdUsuario = 0
                    End If
                    ' The stored value is copied unchanged; nothing here decodes or checks it. A
                    ' NULL column gives String.Empty.
                    If dr("Ds_CriptoSenha") IsNot DBNull.Value Then
                        ' The column's value is handed to the property as it comes from the
                        ' reader. No length, format or emptiness test is applied to it here.
                        .DsCriptoSenha = dr("Ds_CriptoSenha")
                    Else
                        ' An empty result here is String.Empty, not Nothing. A caller that tests
                        ' this property with IsNothing will therefore not see a NULL column as
                        ' missing.
                        .DsCriptoSenha = String.Empty
                    End If
                    ' From here on, flag columns default to String.Empty when NULL, except where a
                    ' comment below says otherwise. To the caller, an empty stored flag and a NULL
                    ' one look the same.
                    If dr("Fl_DescontoAbastecimento") IsNot DBNull.Value Then
                        ' Fl_DescontoAbastecimento is the only flag in this method with an
                        ' underscore right after Fl, and the property drops it. Example: a NULL
                        ' here and a value in FlCBancos_A leave FlDescontoAbastecimento as
                        ' String.Empty and fill FlCBancosA normally.
                        .FlDescontoAbastecimento = dr("Fl_DescontoAbastecimento")
                    Else
                        .FlDescontoAbastecimento = String.Empty
                    End If
                    ' The FlCBancos group is read as four columns with the suffixes _A, _C, _E and
                    ' _I. The literals mix FlC and Flc casing, and each literal must match the
                    ' column name the query returns. The property names follow the same mixed
                    ' casing.
                    If dr("FlCBancos_A") IsNot DBNull.Value Then
                        ' Visual Basic identifiers ignore case, so FlCBancosA and a spelling such
                        ' as FlcBancosA name the same property. Only the casing of the string
                        ' literal reaches the reader's name lookup.
                        .FlCBancosA = dr("FlCBancos_A")
                    Else
                        .FlCBancosA = String.Empty
                    End If
                    If dr("FlcBancos_C") IsNot DBNull.Value Then
                        ' The literal switches to FlcBancos for the _C and _E columns and goes
                        ' back to FlCBancos for _I. Editing a literal to match its neighbours
                        ' changes the name passed to the lookup, not just the style.
                        .FlcBancosC = dr("FlcBancos_C")
                    Else
                        .FlcBancosC = String.Empty
                    End If
                    If dr("FlcBancos_E") IsNot DBNull.Value Then
                        ' Example: if FlcBancos_E is NULL and the other three hold values, only
                        ' FlcBancosE becomes String.Empty. The _A, _C and _I properties keep their
                        ' stored values.
                        .FlcBancosE = dr("FlcBancos_E")
                    Else
                        .FlcBancosE = String.Empty
                    End If
                    If dr("FlCBancos_I") IsNot DBNull.Value Then
                        ' _I completes the FlCBancos group, and each of its four suffixes has its
                        ' own block. Taking one block out would leave that property at whatever
                        ' value the UsuarioBO constructor gave it.
                        .FlCBancosI = dr("FlCBancos_I")
                    Else
                        .FlCBancosI = String.Empty
                    End If
                    ' Four-column group with the suffixes _A, _C, _E and _I. A NULL in one column
                    ' does not affect the other three.
                    If dr("FlCBicos_A") IsNot DBNull.Value Then
                        ' The property names here are the literals with the underscore removed:
                        ' FlCBicos_A becomes FlCBicosA. Following the same pairing keeps a new
                        ' column and its property easy to match.
                        .FlCBicosA = dr("FlCBicos_A")
                    Else
                        .FlCBicosA = String.Empty
                    End If
                    If dr("FlCBicos_C") IsNot DBNull.Value Then
                        ' Example: a row where FlCBicos_C holds a value and FlCBicos_A is NULL
                        ' gives FlCBicosC that value and FlCBicosA String.Empty. Neither block
                        ' looks at the other column.
                        .FlCBicosC = dr("FlCBicos_C")
                    Else
                        .FlCBicosC = String.Empty
                    End If
                    If dr("FlCBicos_E") IsNot DBNull.Value Then
                        .FlCBicosE = dr("FlCBicos_E")
                    Else
                        .FlCBicosE = String.Empty
                    End If
                    If dr("FlCBicos_I") IsNot DBNull.Value Then
                        ' Holding a value in FlCBicos_I does not fill the _A, _C or _E properties.
                        ' Nothing in this method derives one suffix from another.
                        .FlCBicosI = dr("FlCBicos_I")
                    Else
                        .FlCBicosI = String.Empty
                    End If
                    ' This whole group is spelled with a lowercase c after Fl, both in the
                    ' literals and in the property names.
                    If dr("FlcCarCob_A") IsNot DBNull.Value Then
                        ' Both _A and _I in this group use the Flc casing, unlike FlCBancos, where
                        ' the casing changes within the group. The literals passed to the reader
                        ' must stay exactly as written.
                        .FlcCarCobA = dr("FlcCarCob_A")
                    Else
                        .FlcCarCobA = String.Empty
                    End If
                    If dr("FlcCarCob_C") IsNot DBNull.Value Then
                        .FlcCarCobC = dr("FlcCarCob_C")
                    Else
                        .FlcCarCobC = String.Empty
                    End If
                    If dr("FlcCarCob_E") IsNot DBNull.Value Then
                        .FlcCarCobE = dr("FlcCarCob_E")
                    Else
                        .FlcCarCobE = String.Empty
                    End If
                    If dr("FlcCarCob_I") IsNot DBNull.Value Then
                        ' If this lookup raised an exception, for example because the column had
                        ' been renamed, the mapping would stop here. The FlCCartao blocks and
                        ' everything after them would not run, and no UsuarioBO would be returned.
                        .FlcCarCobI = dr("FlcCarCob_I")
                    Else
                        .FlcCarCobI = String.Empty
                    End If
                    ' Four-column group. A new suffix column would need its own block, because
                    ' nothing here iterates over the suffixes.
                    If dr("FlCCartao_A") IsNot DBNull.Value Then
                        .FlCCartaoA = dr("FlCCartao_A")
                    Else
                        .FlCCartaoA = String.Empty
                    End If
                    If dr("FlCCartao_C") IsNot DBNull.Value Then
                        .FlCCartaoC = dr("FlCCartao_C")
                    Else
                        .FlCCartaoC = String.Empty
                    End If
                    If dr("FlCCartao_E") IsNot DBNull.Value Then
                        .FlCCartaoE = dr("FlCCartao_E")
                    Else
                        .FlCCartaoE = String.Empty
                    End If
                    If dr("FlCCartao_I") IsNot DBNull.Value Then
                        ' Example: all four FlCCartao columns NULL leave all four properties as
                        ' String.Empty, which the caller cannot tell apart from four stored empty
                        ' strings.
                        .FlCCartaoI = dr("FlCCartao_I")
                    Else
                        .FlCCartaoI = String.Empty
                    End If
                    ' The FlCCliente group has all four suffixes. The client permissions that
                    ' follow exist only in their _I form.
                    If dr("FlCCliente_A") IsNot DBNull.Value Then
                        ' FlCCliente is a group with all four suffixes. The blocks from
                        ' FlcClienteCobBloq_I to FlCClienteLibVendaCupomAssinado_I that follow are
                        ' separate columns, not further suffixes of this group.
                        .FlCClienteA = dr("FlCCliente_A")
                    Else
                        .FlCClienteA = String.Empty
                    End If
                    If dr("FlCCliente_C") IsNot DBNull.Value Then
                        .FlCClienteC = dr("FlCCliente_C")
                    Else
                        .FlCClienteC = String.Empty
                    End If
                    If dr("FlCCliente_E") IsNot DBNull.Value Then
                        .FlCClienteE = dr("FlCCliente_E")
                    Else
                        .FlCClienteE = String.Empty
                    End If
                    If dr("FlCCliente_I") IsNot DBNull.Value Then
                        ' FlCClienteI and the single-column permissions below are filled from
                        ' different columns. Reading one of these properties tells a caller
                        ' nothing about the others.
                        .FlCClienteI = dr("FlCCliente_I")
                    Else
                        .FlCClienteI = String.Empty
                    End If
                    ' From here to FlCClienteLibVendaCupomAssinado_I, each permission exists only
                    ' as an _I column; no _A, _C or _E counterpart is read. Casing varies between
                    ' Flc and FlC, and each literal must match its column exactly.
                    If dr("FlcClienteCobBloq_I") IsNot DBNull.Value Then
                        ' Example: a NULL in FlcClienteCobBloq_I sets FlcClienteCobBloqI to
                        ' String.Empty, even when FlCCliente_I in the same row holds a value.
                        .FlcClienteCobBloqI = dr("FlcClienteCobBloq_I")
                    Else
                        .FlcClienteCobBloqI = String.Empty
                    End If
                    If dr("FlcClienteCom_I") IsNot DBNull.Value Then
                        .FlcClienteComI = dr("FlcClienteCom_I")
                    Else
                        .FlcClienteComI = String.Empty
                    End If
                    If dr("FlCClienteCred_I") IsNot DBNull.Value Then
                        ' FlCClienteCred_I uses the FlC casing, while its neighbours
                        ' FlcClienteCobBloq_I and FlcClienteCom_I use Flc. Each literal is looked
                        ' up as written.
                        .FlCClienteCredI = dr("FlCClienteCred_I")
                    Else
                        .FlCClienteCredI = String.Empty
                    End If
                    If dr("FlCClienteLibCredito_I") IsNot DBNull.Value Then
                        .FlCClienteLibCreditoI = dr("FlCClienteLibCredito_I")
                    Else
                        .FlCClienteLibCreditoI = String.Empty
                    End If
                    If dr("FlCClienteLibVendaCupomAssinado_I") IsNot DBNull.Value Then
                        ' This is the longest of the client literals. As with the others, the
                        ' property name drops only the underscore before the suffix letter.
                        .FlCClienteLibVendaCupomAssinadoI = dr("FlCClienteLibVendaCupomAssinado_I")
                    Else
                        .FlCClienteLibVendaCupomAssinadoI = String.Empty
                    End If
                    ' Four-column group with the same NULL-to-String.Empty rule as the groups
                    ' above.
                    If dr("FlCConBan_A") IsNot DBNull.Value Then
                        .FlCConBanA = dr("FlCConBan_A")
                    Else
                        .FlCConBanA = String.Empty
                    End If
                    If dr("FlCConBan_C") IsNot DBNull.Value Then
                        .FlCConBanC = dr("FlCConBan_C")
                    Else
                        .FlCConBanC = String.Empty
                    End If
                    If dr("FlCConBan_E") IsNot DBNull.Value Then
                        .FlCConBanE = dr("FlCConBan_E")
                    Else
                        .FlCConBanE = String.Empty
                    End If
                    If dr("FlCConBan_I") IsNot DBNull.Value Then
                        ' Example: FlCConBan_I holding a value and FlCConBan_A NULL give
                        ' FlCConBanI that value and FlCConBanA String.Empty.
                        .FlCConBanI = dr("FlCConBan_I")
                    Else
                        .FlCConBanI = String.Empty
                    End If
                    ' FlcCondEspecialPreco has only a _U column. FlEFaturamento_U and
                    ' FlmCaixaConferencia_U below have the same single-_U form.
                    If dr("FlcCondEspecialPreco_U") IsNot DBNull.Value Then
                        ' Only a _U column is read for this permission, so no _A, _C, _E or _I
                        ' property is filled for FlcCondEspecialPreco.
                        .FlcCondEspecialPrecoU = dr("FlcCondEspecialPreco_U")
                    Else
                        .FlcCondEspecialPrecoU = String.Empty
                    End If
                    ' Four-column group. Each column is looked up by name, so the order of these
                    ' blocks does not depend on the column order in the query.
                    If dr("FlCFornecedor_A") IsNot DBNull.Value Then
                        .FlCFornecedorA = dr("FlCFornecedor_A")
                    Else
                        .FlCFornecedorA = String.Empty
                    End If
                    If dr("FlCFornecedor_C") IsNot DBNull.Value Then
                        .FlCFornecedorC = dr("FlCFornecedor_C")
                    Else
                        .FlCFornecedorC = String.Empty
                    End If
                    If dr("FlCFornecedor_E") IsNot DBNull.Value Then
                        .FlCFornecedorE = dr("FlCFornecedor_E")
                    Else
                        .FlCFornecedorE = String.Empty
                    End If
                    If dr("FlCFornecedor_I") IsNot DBNull.Value Then
                        ' Example: a FlCFornecedor row with all four columns NULL leaves all four
                        ' properties as String.Empty. To the caller this looks the same as four
                        ' stored empty strings.
                        .FlCFornecedorI = dr("FlCFornecedor_I")
                    Else
                        .FlCFornecedorI = String.Empty
                    End If
                    ' Four-column group with the same default rule.
                    If dr("FlCFuncionario_A") IsNot DBNull.Value Then
                        ' The FlCFuncionario flags are separate from Cd_Funcionario above. The
                        ' code defaults to 0 when NULL, and these flags default to String.Empty.
                        .FlCFuncionarioA = dr("FlCFuncionario_A")
                    Else
                        .FlCFuncionarioA = String.Empty
                    End If
                    If dr("FlCFuncionario_C") IsNot DBNull.Value Then
                        .FlCFuncionarioC = dr("FlCFuncionario_C")
                    Else
                        .FlCFuncionarioC = String.Empty
                    End If
                    If dr("FlCFuncionario_E") IsNot DBNull.Value Then
                        .FlCFuncionarioE = dr("FlCFuncionario_E")
                    Else
                        .FlCFuncionarioE = String.Empty
                    End If
                    If dr("FlCFuncionario_I") IsNot DBNull.Value Then
                        ' A failed conversion of FlCFuncionario_I would end the mapping at this
                        ' point, in the same way as an unknown column name.
                        .FlCFuncionarioI = dr("FlCFuncionario_I")
                    Else
                        .FlCFuncionarioI = String.Empty
                    End If
                    ' This permission is read from a single _I column only.
                    If dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I") IsNot DBNull.Value Then
                        ' The property keeps the full name with the suffix letter appended, so
                        ' FlCLiberarLimiteCreditoAcimaValorPadrao_I becomes
                        ' FlCLiberarLimiteCreditoAcimaValorPadraoI.
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I")
                    Else
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
                    End If
                    ' Four-column group.
                    If dr("FlCPonVen_A") IsNot DBNull.Value Then
                        .FlCPonVenA = dr("FlCPonVen_A")
                    Else
                        .FlCPonVenA = String.Empty
                    End If
                    If dr("FlCPonVen_C") IsNot DBNull.Value Then
                        ' Example: FlCPonVen_C holding a value and FlCPonVen_E NULL give
                        ' FlCPonVenC that value and FlCPonVenE String.Empty.
                        .FlCPonVenC = dr("FlCPonVen_C")
                    Else
                        .FlCPonVenC = String.Empty
                    End If
                    If dr("FlCPonVen_E") IsNot DBNull.Value Then
                        .FlCPonVenE = dr("FlCPonVen_E")
                    Else
                        .FlCPonVenE = String.Empty
                    End If
                    If dr("FlCPonVen_I") IsNot DBNull.Value Then
                        .FlCPonVenI = dr("FlCPonVen_I")
                    Else
                        .FlCPonVenI = String.Empty
                    End If
                    ' Four-column group.
                    If dr("FlCProdutos_A") IsNot DBNull.Value Then
                        .FlCProdutosA = dr("FlCProdutos_A")
                    Else
                        .FlCProdutosA = String.Empty
                    End If
                    If dr("FlCProdutos_C") IsNot DBNull.Value Then
                        .FlCProdutosC = dr("FlCProdutos_C")
                    Else
                        .FlCProdutosC = String.Empty
                    End If
                    If dr("FlCProdutos_E") IsNot DBNull.Value Then
                        .FlCProdutosE = dr("FlCProdutos_E")
                    Else
                        .FlCProdutosE = String.Empty
                    End If
                    If dr("FlCProdutos_I") IsNot DBNull.Value Then
                        ' FlCProdutos_I completes its group. The FlCSecoes blocks that follow have
                        ' the same four-suffix form and the same default.
                        .FlCProdutosI = dr("FlCProdutos_I")
                    Else
                        .FlCProdutosI = String.Empty
                    End If
                    ' Four-column group.
                    If dr("FlCSecoes_A") IsNot DBNull.Value Then
                        .FlCSecoesA = dr("FlCSecoes_A")
                    Else
                        .FlCSecoesA = String.Empty
                    End If
                    If dr("FlCSecoes_C") IsNot DBNull.Value Then
                        .FlCSecoesC = dr("FlCSecoes_C")
                    Else
                        .FlCSecoesC = String.Empty
                    End If
                    If dr("FlCSecoes_E") IsNot DBNull.Value Then
                        .FlCSecoesE = dr("FlCSecoes_E")
                    Else
                        .FlCSecoesE = String.Empty
                    End If
                    If dr("FlCSecoes_I") IsNot DBNull.Value Then
                        ' Example: a NULL only in FlCSecoes_I makes FlCSecoesI String.Empty and
                        ' leaves FlCSecoesA, FlCSecoesC and FlCSecoesE as stored.
                        .FlCSecoesI = dr("FlCSecoes_I")
                    Else
                        .FlCSecoesI = String.Empty
                    End If
                    ' Four-column group.
                    If dr("FlCUsuarios_A") IsNot DBNull.Value Then
                        ' These flags are copied like the others. Obter itself never reads any of
                        ' bo's flags: its only access check is the earlier _acessoPermitido call,
                        ' made before the query ran.
                        .FlCUsuariosA = dr("FlCUsuarios_A")
                    Else
                        .FlCUsuariosA = String.Empty
                    End If
                    If dr("FlCUsuarios_C") IsNot DBNull.Value Then
                        .FlCUsuariosC = dr("FlCUsuarios_C")
                    Else
                        .FlCUsuariosC = String.Empty
                    End If
                    If dr("FlCUsuarios_E") IsNot DBNull.Value Then
                        .FlCUsuariosE = dr("FlCUsuarios_E")
                    Else
                        .FlCUsuariosE = String.Empty
                    End If
                    If dr("FlCUsuarios_I") IsNot DBNull.Value Then
                        ' Example: FlCUsuarios_I NULL with FlCUsuarios_A holding a value gives
                        ' FlCUsuariosI String.Empty and FlCUsuariosA the value. The method does
                        ' not reconcile the two.
                        .FlCUsuariosI = dr("FlCUsuarios_I")
                    Else
                        .FlCUsuariosI = String.Empty
                    End If
                    ' Four-column group; it is the last of the FlC groups.
                    If dr("FlCVeiculos_A") IsNot DBNull.Value Then
                        .FlCVeiculosA = dr("FlCVeiculos_A")
                    Else
                        .FlCVeiculosA = String.Empty
                    End If
                    If dr("FlCVeiculos_C") IsNot DBNull.Value Then
                        .FlCVeiculosC = dr("FlCVeiculos_C")
                    Else
                        .FlCVeiculosC = String.Empty
                    End If
                    If dr("FlCVeiculos_E") IsNot DBNull.Value Then
                        .FlCVeiculosE = dr("FlCVeiculos_E")
                    Else
                        .FlCVeiculosE = String.Empty
                    End If
                    If dr("FlCVeiculos_I") IsNot DBNull.Value Then
                        ' After FlCVeiculos_I the reading moves from the FlC prefix to FlE. The
                        ' code treats every prefix alike, so a prefix is only a naming group here.
                        .FlCVeiculosI = dr("FlCVeiculos_I")
                    Else
                        .FlCVeiculosI = String.Empty
                    End If
                    ' This is a single _U column, with no other suffixes.
                    If dr("FlEFaturamento_U") IsNot DBNull.Value Then
                        .FlEFaturamentoU = dr("FlEFaturamento_U")
                    Else
                        .FlEFaturamentoU = String.Empty
                    End If
                    ' Four-column group for the FlE prefix.
                    If dr("FlEFecDiario_A") IsNot DBNull.Value Then
                        ' Example: FlEFecDiario_A with a value and FlEFecDiario_I NULL give
                        ' FlEFecDiarioA the value and FlEFecDiarioI String.Empty.
                        .FlEFecDiarioA = dr("FlEFecDiario_A")
                    Else
                        .FlEFecDiarioA = String.Empty
                    End If
                    If dr("FlEFecDiario_C") IsNot DBNull.Value Then
                        .FlEFecDiarioC = dr("FlEFecDiario_C")
                    Else
                        .FlEFecDiarioC = String.Empty
                    End If
                    If dr("FlEFecDiario_E") IsNot DBNull.Value Then
                        .FlEFecDiarioE = dr("FlEFecDiario_E")
                    Else
                        .FlEFecDiarioE = String.Empty
                    End If
                    If dr("FlEFecDiario_I") IsNot DBNull.Value Then
                        ' FlEFecDiario_I is the last FlE column read here. The next block is the
                        ' single lowercase-m FlmCaixaConferencia_U.
                        .FlEFecDiarioI = dr("FlEFecDiario_I")
                    Else
                        .FlEFecDiarioI = String.Empty
                    End If
                    ' The literal uses a lowercase m after Fl, unlike the FlM groups around it.
                    ' Both the literal and the property keep that spelling.
                    If dr("FlmCaixaConferencia_U") IsNot DBNull.Value Then
                        .FlmCaixaConferenciaU = dr("FlmCaixaConferencia_U")
                    Else
                        .FlmCaixaConferenciaU = String.Empty
                    End If
                    ' The FlM groups start here, with the same four-suffix form and the same
                    ' String.Empty default.
                    If dr("FlMCobrancas_A") IsNot DBNull.Value Then
                        ' Example: FlMCobrancas_A and FlMCobrancas_C both NULL leave FlMCobrancasA
                        ' and FlMCobrancasC as String.Empty, while the _E and _I properties take
                        ' their stored values.
                        .FlMCobrancasA = dr("FlMCobrancas_A")
                    Else
                        .FlMCobrancasA = String.Empty
                    End If
                    If dr("FlMCobrancas_C") IsNot DBNull.Value Then
                        .FlMCobrancasC = dr("FlMCobrancas_C")
                    Else
                        .FlMCobrancasC = String.Empty
                    End If
                    If dr("FlMCobrancas_E") IsNot DBNull.Value Then
                        .FlMCobrancasE = dr("FlMCobrancas_E")
                    Else
                        .FlMCobrancasE = String.Empty
                    End If
                    If dr("FlMCobrancas_I") IsNot DBNull.Value Then
                        .FlMCobrancasI = dr("FlMCobrancas_I")
                    Else
                        .FlMCobrancasI = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_A") IsNot DBNull.Value Then
                        ' FlMColetaDeSangria and FlMConferenciaDeColetaDeSangria below are
                        ' separate groups. A value in one has no effect on the properties of the
                        ' other.
                        .FlMColetaDeSangriaA = dr("FlMColetaDeSangria_A")
                    Else
                        .FlMColetaDeSangriaA = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaC = dr("FlMColetaDeSangria_C")
                    Else
                        .FlMColetaDeSangriaC = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaE = dr("FlMColetaDeSangria_E")
                    Else
                        .FlMColetaDeSangriaE = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_I") IsNot DBNull.Value Then
                        ' Example: only FlMColetaDeSangria_I NULL gives String.Empty in
                        ' FlMColetaDeSangriaI. The three other properties of the group keep what
                        ' the row holds.
                        .FlMColetaDeSangriaI = dr("FlMColetaDeSangria_I")
                    Else
                        .FlMColetaDeSangriaI = String.Empty
                    End If
                    If dr("FlMConCor_A") IsNot DBNull.Value Then
                        ' Example: all four FlMConCor columns holding values give all four
                        ' properties those values. No block reads a neighbouring column.
                        .FlMConCorA = dr("FlMConCor_A")
                    Else
                        .FlMConCorA = String.Empty
                    End If
                    If dr("FlMConCor_C") IsNot DBNull.Value Then
                        .FlMConCorC = dr("FlMConCor_C")
                    Else
                        .FlMConCorC = String.Empty
                    End If
                    If dr("FlMConCor_E") IsNot DBNull.Value Then
                        .FlMConCorE = dr("FlMConCor_E")
                    Else
                        .FlMConCorE = String.Empty
                    End If
                    If dr("FlMConCor_I") IsNot DBNull.Value Then
                        .FlMConCorI = dr("FlMConCor_I")
                    Else
                        .FlMConCorI = String.Empty
                    End If
                    ' Four-column group. The long literal must match the column name character for
                    ' character.
                    If dr("FlMConferenciaDeColetaDeSangria_A") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaA = dr("FlMConferenciaDeColetaDeSangria_A")
                    Else
                        .FlMConferenciaDeColetaDeSangriaA = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaC = dr("FlMConferenciaDeColetaDeSangria_C")
                    Else
                        .FlMConferenciaDeColetaDeSangriaC = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaE = dr("FlMConferenciaDeColetaDeSangria_E")
                    Else
                        .FlMConferenciaDeColetaDeSangriaE = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_I") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaI = dr("FlMConferenciaDeColetaDeSangria_I")
                    Else
                        .FlMConferenciaDeColetaDeSangriaI = String.Empty
                    End If
                    If dr("FlMConPag_A") IsNot DBNull.Value Then
                        ' FlMConPag has the four-suffix form. Its property names are the literals
                        ' with the underscore removed, such as FlMConPagA.
                        .FlMConPagA = dr("FlMConPag_A")
                    Else
                        .FlMConPagA = String.Empty
                    End If
                    If dr("FlMConPag_C") IsNot DBNull.Value Then
                        .FlMConPagC = dr("FlMConPag_C")
                    Else
                        .FlMConPagC = String.Empty
                    End If
                    If dr("FlMConPag_E") IsNot DBNull.Value Then
                        .FlMConPagE = dr("FlMConPag_E")
                    Else
                        .FlMConPagE = String.Empty
                    End If
                    If dr("FlMConPag_I") IsNot DBNull.Value Then
                        .FlMConPagI = dr("FlMConPag_I")
                    Else
                        .FlMConPagI = String.Empty
                    End If
                    If dr("FlMContasAPagar_A") IsNot DBNull.Value Then
                        ' FlMContasAPagar has the four-suffix form, while FlMContasReceberLibJuros
                        ' just below exists only as an _I column.
                        .FlMContasAPagarA = dr("FlMContasAPagar_A")
                    Else
                        .FlMContasAPagarA = String.Empty
                    End If
                    If dr("FlMContasAPagar_C") IsNot DBNull.Value Then
                        .FlMContasAPagarC = dr("FlMContasAPagar_C")
                    Else
                        .FlMContasAPagarC = String.Empty
                    End If
                    If dr("FlMContasAPagar_E") IsNot DBNull.Value Then
                        .FlMContasAPagarE = dr("FlMContasAPagar_E")
                    Else
                        .FlMContasAPagarE = String.Empty
                    End If
                    If dr("FlMContasAPagar_I") IsNot DBNull.Value Then
                        .FlMContasAPagarI = dr("FlMContasAPagar_I")
                    Else
                        .FlMContasAPagarI = String.Empty
                    End If
                    ' This permission is read from a single _I column only.
                    If dr("FlMContasReceberLibJuros_I") IsNot DBNull.Value Then
                        .FlMContasReceberLibJurosI = dr("FlMContasReceberLibJuros_I")
                    Else
                        .FlMContasReceberLibJurosI = String.Empty
                    End If
                    If dr("FlMCupomFiscal_A") IsNot DBNull.Value Then
                        ' Example: FlMCupomFiscal_E NULL gives FlMCupomFiscalE String.Empty.
                        ' FlPermitidoRelCuponsFiscais, further down, is a separate column and is
                        ' not affected.
                        .FlMCupomFiscalA = dr("FlMCupomFiscal_A")
                    Else
                        .FlMCupomFiscalA = String.Empty
                    End If
                    If dr("FlMCupomFiscal_C") IsNot DBNull.Value Then
                        .FlMCupomFiscalC = dr("FlMCupomFiscal_C")
                    Else
                        .FlMCupomFiscalC = String.Empty
                    End If
                    If dr("FlMCupomFiscal_E") IsNot DBNull.Value Then
                        .FlMCupomFiscalE = dr("FlMCupomFiscal_E")
                    Else
                        .FlMCupomFiscalE = String.Empty
                    End If
                    If dr("FlMCupomFiscal_I") IsNot DBNull.Value Then
                        .FlMCupomFiscalI = dr("FlMCupomFiscal_I")
                    Else
                        .FlMCupomFiscalI = String.Empty
                    End If
                    If dr("FlMDespesas_A") IsNot DBNull.Value Then
                        ' FlMDespesas and the report column FlPermitidoRelDespesas are read from
                        ' different columns. A value in one is not copied into the other.
                        .FlMDespesasA = dr("FlMDespesas_A")
                    Else
                        .FlMDespesasA = String.Empty
                    End If
                    If dr("FlMDespesas_C") IsNot DBNull.Value Then
                        .FlMDespesasC = dr("FlMDespesas_C")
                    Else
                        .FlMDespesasC = String.Empty
                    End If
                    If dr("FlMDespesas_E") IsNot DBNull.Value Then
                        .FlMDespesasE = dr("FlMDespesas_E")
                    Else
                        .FlMDespesasE = String.Empty
                    End If
                    If dr("FlMDespesas_I") IsNot DBNull.Value Then
                        .FlMDespesasI = dr("FlMDespesas_I")
                    Else
                        .FlMDespesasI = String.Empty
                    End If
                    If dr("FlMEmprestimo_A") IsNot DBNull.Value Then
                        ' Example: FlMEmprestimo_C holding a value and FlMEmprestimo_E NULL give
                        ' FlMEmprestimoC the value and FlMEmprestimoE String.Empty.
                        .FlMEmprestimoA = dr("FlMEmprestimo_A")
                    Else
                        .FlMEmprestimoA = String.Empty
                    End If
                    If dr("FlMEmprestimo_C") IsNot DBNull.Value Then
                        .FlMEmprestimoC = dr("FlMEmprestimo_C")
                    Else
                        .FlMEmprestimoC = String.Empty
                    End If
                    If dr("FlMEmprestimo_E") IsNot DBNull.Value Then
                        .FlMEmprestimoE = dr("FlMEmprestimo_E")
                    Else
                        .FlMEmprestimoE = String.Empty
                    End If
                    If dr("FlMEmprestimo_I") IsNot DBNull.Value Then
                        .FlMEmprestimoI = dr("FlMEmprestimo_I")
                    Else
                        .FlMEmprestimoI = String.Empty
                    End If
                    If dr("FlMFecCai_A") IsNot DBNull.Value Then
                        ' FlMFecCai groups four columns. FlEFecDiario above is a different group
                        ' with its own columns, and neither block reads the other.
                        .FlMFecCaiA = dr("FlMFecCai_A")
                    Else
                        .FlMFecCaiA = String.Empty
                    End If
                    If dr("FlMFecCai_C") IsNot DBNull.Value Then
                        .FlMFecCaiC = dr("FlMFecCai_C")
                    Else
                        .FlMFecCaiC = String.Empty
                    End If
                    If dr("FlMFecCai_E") IsNot DBNull.Value Then
                        .FlMFecCaiE = dr("FlMFecCai_E")
                    Else
                        .FlMFecCaiE = String.Empty
                    End If
                    If dr("FlMFecCai_I") IsNot DBNull.Value Then
                        .FlMFecCaiI = dr("FlMFecCai_I")
                    Else
                        .FlMFecCaiI = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_A") IsNot DBNull.Value Then
                        ' FlMInventarioDeEstoque is read independently of
                        ' Ic_PermitidoVisualizarEstoqueNoInventario, which is a separate column
                        ' further down.
                        .FlMInventarioDeEstoqueA = dr("FlMInventarioDeEstoque_A")
                    Else
                        .FlMInventarioDeEstoqueA = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_C") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueC = dr("FlMInventarioDeEstoque_C")
                    Else
                        .FlMInventarioDeEstoqueC = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_E") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueE = dr("FlMInventarioDeEstoque_E")
                    Else
                        .FlMInventarioDeEstoqueE = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_I") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueI = dr("FlMInventarioDeEstoque_I")
                    Else
                        .FlMInventarioDeEstoqueI = String.Empty
                    End If
                    If dr("FlMLanBan_A") IsNot DBNull.Value Then
                        ' FlMLanBan has the four-suffix form. It has no tie in this code to the
                        ' Ic_PermitidoConciliarBanco or Ic_PermitidoDesconciliarBanco flags.
                        .FlMLanBanA = dr("FlMLanBan_A")
                    Else
                        .FlMLanBanA = String.Empty
                    End If
                    If dr("FlMLanBan_C") IsNot DBNull.Value Then
                        .FlMLanBanC = dr("FlMLanBan_C")
                    Else
                        .FlMLanBanC = String.Empty
                    End If
                    If dr("FlMLanBan_E") IsNot DBNull.Value Then
                        .FlMLanBanE = dr("FlMLanBan_E")
                    Else
                        .FlMLanBanE = String.Empty
                    End If
                    If dr("FlMLanBan_I") IsNot DBNull.Value Then
                        .FlMLanBanI = dr("FlMLanBan_I")
                    Else
                        .FlMLanBanI = String.Empty
                    End If
                    ' This column has no suffix at all, unlike the neighbouring FlM groups. The
                    ' literal and the property share the bare name.
                    If dr("FlMLiberarChequeRestricao") IsNot DBNull.Value Then
                        .FlMLiberarChequeRestricao = dr("FlMLiberarChequeRestricao")
                    Else
                        .FlMLiberarChequeRestricao = String.Empty
                    End If
                    If dr("FlMNotaEntrada_A") IsNot DBNull.Value Then
                        ' Example: a row with FlMNotaEntrada_A and FlMNotaSaida_A both NULL leaves
                        ' both FlMNotaEntradaA and FlMNotaSaidaA as String.Empty.
                        .FlMNotaEntradaA = dr("FlMNotaEntrada_A")
                    Else
                        .FlMNotaEntradaA = String.Empty
                    End If
                    If dr("FlMNotaEntrada_C") IsNot DBNull.Value Then
                        .FlMNotaEntradaC = dr("FlMNotaEntrada_C")
                    Else
                        .FlMNotaEntradaC = String.Empty
                    End If
                    If dr("FlMNotaEntrada_E") IsNot DBNull.Value Then
                        .FlMNotaEntradaE = dr("FlMNotaEntrada_E")
                    Else
                        .FlMNotaEntradaE = String.Empty
                    End If
                    If dr("FlMNotaEntrada_I") IsNot DBNull.Value Then
                        .FlMNotaEntradaI = dr("FlMNotaEntrada_I")
                    Else
                        .FlMNotaEntradaI = String.Empty
                    End If
                    If dr("FlMNotaSaida_A") IsNot DBNull.Value Then
                        .FlMNotaSaidaA = dr("FlMNotaSaida_A")
                    Else
                        .FlMNotaSaidaA = String.Empty
                    End If
                    If dr("FlMNotaSaida_C") IsNot DBNull.Value Then
                        .FlMNotaSaidaC = dr("FlMNotaSaida_C")
                    Else
                        .FlMNotaSaidaC = String.Empty
                    End If
                    If dr("FlMNotaSaida_E") IsNot DBNull.Value Then
                        .FlMNotaSaidaE = dr("FlMNotaSaida_E")
                    Else
                        .FlMNotaSaidaE = String.Empty
                    End If
                    If dr("FlMNotaSaida_I") IsNot DBNull.Value Then
                        ' FlMNotaSaida_I completes the note groups. The FlMOS group that follows
                        ' uses the same suffix letters.
                        .FlMNotaSaidaI = dr("FlMNotaSaida_I")
                    Else
                        .FlMNotaSaidaI = String.Empty
                    End If
                    ' The group name is only two letters, so the literals read FlMOS_A and so on,
                    ' and the properties read FlMOSA and so on.
                    If dr("FlMOS_A") IsNot DBNull.Value Then
                        .FlMOSA = dr("FlMOS_A")
                    Else
                        .FlMOSA = String.Empty
                    End If
                    If dr("FlMOS_C") IsNot DBNull.Value Then
                        .FlMOSC = dr("FlMOS_C")
                    Else
                        .FlMOSC = String.Empty
                    End If
                    If dr("FlMOS_E") IsNot DBNull.Value Then
                        .FlMOSE = dr("FlMOS_E")
                    Else
                        .FlMOSE = String.Empty
                    End If
                    If dr("FlMOS_I") IsNot DBNull.Value Then
                        .FlMOSI = dr("FlMOS_I")
                    Else
                        ' Example: FlMOS_I NULL with FlMOS_A holding a value gives FlMOSI
                        ' String.Empty and FlMOSA the stored value.
                        .FlMOSI = String.Empty
                    End If
                    ' This permission is read from a single _I column only.
                    If dr("FlMPagamentos_I") IsNot DBNull.Value Then
                        .FlMPagamentosI = dr("FlMPagamentos_I")
                    Else
                        .FlMPagamentosI = String.Empty
                    End If
                    ' This is the only Fl column whose NULL default is CStr(0), which is "0",
                    ' rather than String.Empty. A NULL column reaches the caller as "0". Code that
                    ' tests for an empty value will not treat this flag as unset.
                    If dr("FlMPermitidoAfericoes") IsNot DBNull.Value Then
                        ' A non-NULL value is copied as stored, so only a NULL is turned into "0".
                        ' A stored empty string still arrives as an empty string.
                        .FlMPermitidoAfericoes = dr("FlMPermitidoAfericoes")
                    Else
                        .FlMPermitidoAfericoes = CStr(0)
                    End If
                    ' This permission is read from a single _I column only.
                    If dr("FlMPosFin_I") IsNot DBNull.Value Then
                        .FlMPosFinI = dr("FlMPosFin_I")
                    Else
                        .FlMPosFinI = String.Empty
                    End If
                    ' Four-column group; it is the last of the FlM groups.
                    If dr("FlMTraEst_A") IsNot DBNull.Value Then
                        .FlMTraEstA = dr("FlMTraEst_A")
                    Else
                        .FlMTraEstA = String.Empty
                    End If
                    If dr("FlMTraEst_C") IsNot DBNull.Value Then
                        .FlMTraEstC = dr("FlMTraEst_C")
                    Else
                        .FlMTraEstC = String.Empty
                    End If
                    If dr("FlMTraEst_E") IsNot DBNull.Value Then
                        .FlMTraEstE = dr("FlMTraEst_E")
                    Else
                        .FlMTraEstE = String.Empty
                    End If
                    If dr("FlMTraEst_I") IsNot DBNull.Value Then
                        ' FlMTraEst_I is the last suffixed FlM column. The report columns that
                        ' follow have no suffix at all.
                        .FlMTraEstI = dr("FlMTraEst_I")
                    Else
                        .FlMTraEstI = String.Empty
                    End If
                    ' The FlPermitidoRel columns have no suffix: there is one column per report,
                    ' and each defaults to String.Empty when NULL.
                    If dr("FlPermitidoRelAbastecimentos") IsNot DBNull.Value Then
                        .FlPermitidoRelAbastecimentos = dr("FlPermitidoRelAbastecimentos")
                    Else
                        .FlPermitidoRelAbastecimentos = String.Empty
                    End If
                    If dr("FlPermitidoRelAfericoes") IsNot DBNull.Value Then
                        ' FlPermitidoRelAfericoes is a different column from FlMPermitidoAfericoes
                        ' above, and the two use different NULL defaults: String.Empty here and
                        ' "0" there.
                        .FlPermitidoRelAfericoes = dr("FlPermitidoRelAfericoes")
                    Else
                        .FlPermitidoRelAfericoes = String.Empty
                    End If
                    If dr("FlPermitidoRelCaixaGeral") IsNot DBNull.Value Then
                        .FlPermitidoRelCaixaGeral = dr("FlPermitidoRelCaixaGeral")
                    Else
                        .FlPermitidoRelCaixaGeral = String.Empty
                    End If
                    If dr("FlPermitidoRelCaixasVendasRecebimentos") IsNot DBNull.Value Then
                        .FlPermitidoRelCaixasVendasRecebimentos = dr("FlPermitidoRelCaixasVendasRecebimentos")
                    Else
                        .FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                    End If
                    If dr("FlPermitidoRelCapitalDeGiro") IsNot DBNull.Value Then
                        .FlPermitidoRelCapitalDeGiro = dr("FlPermitidoRelCapitalDeGiro")
                    Else
                        .FlPermitidoRelCapitalDeGiro = String.Empty
                    End If
                    If dr("FlPermitidoRelCheques") IsNot DBNull.Value Then
                        .FlPermitidoRelCheques = dr("FlPermitidoRelCheques")
                    Else
                        .FlPermitidoRelCheques = String.Empty
                    End If
                    If dr("FlPermitidoRelClientes") IsNot DBNull.Value Then
                        ' Example: FlPermitidoRelClientes NULL gives String.Empty, while
                        ' FlPermitidoRelCheques just above keeps whatever the row holds.
                        .FlPermitidoRelClientes = dr("FlPermitidoRelClientes")
                    Else
                        .FlPermitidoRelClientes = String.Empty
                    End If
                    If dr("FlPermitidoRelCompras") IsNot DBNull.Value Then
                        .FlPermitidoRelCompras = dr("FlPermitidoRelCompras")
                    Else
                        .FlPermitidoRelCompras = String.Empty
                    End If
                    If dr("FlPermitidoRelConciliacaoDosTanques") IsNot DBNull.Value Then
                        .FlPermitidoRelConciliacaoDosTanques = dr("FlPermitidoRelConciliacaoDosTanques")
                    Else
                        .FlPermitidoRelConciliacaoDosTanques = String.Empty
                    End If
                    If dr("FlPermitidoRelContasAPagar") IsNot DBNull.Value Then
                        .FlPermitidoRelContasAPagar = dr("FlPermitidoRelContasAPagar")
                    Else
                        .FlPermitidoRelContasAPagar = String.Empty
                    End If
                    If dr("FlPermitidoRelContasAReceber") IsNot DBNull.Value Then
                        ' FlPermitidoRelContasAPagar and FlPermitidoRelContasAReceber are both
                        ' report flags. Each is read from its own column, with no link to the
                        ' FlMContasAPagar group.
                        .FlPermitidoRelContasAReceber = dr("FlPermitidoRelContasAReceber")
                    Else
                        .FlPermitidoRelContasAReceber = String.Empty
                    End If
                    ' The column name has a lowercase e in "Deentradas". The literal must keep
                    ' that spelling to match the result set.
                    If dr("FlPermitidoRelControleDeentradas") IsNot DBNull.Value Then
                        .FlPermitidoRelControleDeentradas = dr("FlPermitidoRelControleDeentradas")
                    Else
                        .FlPermitidoRelControleDeentradas = String.Empty
                    End If
                    If dr("FlPermitidoRelCuponsFiscais") IsNot DBNull.Value Then
                        .FlPermitidoRelCuponsFiscais = dr("FlPermitidoRelCuponsFiscais")
                    Else
                        .FlPermitidoRelCuponsFiscais = String.Empty
                    End If
                    If dr("FlPermitidoRelDespesas") IsNot DBNull.Value Then
                        .FlPermitidoRelDespesas = dr("FlPermitidoRelDespesas")
                    Else
                        .FlPermitidoRelDespesas = String.Empty
                    End If
                    If dr("FlPermitidoRelEstoque") IsNot DBNull.Value Then
                        .FlPermitidoRelEstoque = dr("FlPermitidoRelEstoque")
                    Else
                        .FlPermitidoRelEstoque = String.Empty
                    End If
                    If dr("FlPermitidoRelEstoqueDeCombustiveis") IsNot DBNull.Value Then
                        ' FlPermitidoRelEstoque and FlPermitidoRelEstoqueDeCombustiveis are
                        ' separate columns. A NULL in one leaves the other as stored.
                        .FlPermitidoRelEstoqueDeCombustiveis = dr("FlPermitidoRelEstoqueDeCombustiveis")
                    Else
                        .FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelFaturamento") IsNot DBNull.Value Then
                        .FlPermitidoRelFaturamento = dr("FlPermitidoRelFaturamento")
                    Else
                        .FlPermitidoRelFaturamento = String.Empty
                    End If
                    If dr("FlPermitidoRelHistoricoPrecosCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelHistoricoPrecosCombustiveis = dr("FlPermitidoRelHistoricoPrecosCombustiveis")
                    Else
                        .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelInadimplencia") IsNot DBNull.Value Then
                        ' Each report flag is copied without interpretation, so
                        ' FlPermitidoRelInadimplencia receives whatever value the column holds.
                        .FlPermitidoRelInadimplencia = dr("FlPermitidoRelInadimplencia")
                    Else
                        .FlPermitidoRelInadimplencia = String.Empty
                    End If
                    ' Same rule as the other report columns: NULL gives String.Empty.
                    If dr("FlPermitidoRelLMC") IsNot DBNull.Value Then
                        .FlPermitidoRelLMC = dr("FlPermitidoRelLMC")
                    Else
                        .FlPermitidoRelLMC = String.Empty
                    End If
                    If dr("FlPermitidoRelMovimentoDeCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelMovimentoDeCombustiveis = dr("FlPermitidoRelMovimentoDeCombustiveis")
                    Else
                        .FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelNotasDeEntrada") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeEntrada = dr("FlPermitidoRelNotasDeEntrada")
                    Else
                        .FlPermitidoRelNotasDeEntrada = String.Empty
                    End If
                    If dr("FlPermitidoRelNotasDeSaida") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeSaida = dr("FlPermitidoRelNotasDeSaida")
                    Else
                        .FlPermitidoRelNotasDeSaida = String.Empty
                    End If
                    If dr("FlPermitidoRelPagamentos") IsNot DBNull.Value Then
                        ' FlPermitidoRelPagamentos is a separate column from the single
                        ' FlMPagamentos_I permission read earlier.
                        .FlPermitidoRelPagamentos = dr("FlPermitidoRelPagamentos")
                    Else
                        .FlPermitidoRelPagamentos = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecoNegociado") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoNegociado = dr("FlPermitidoRelPrecoNegociado")
                    Else
                        .FlPermitidoRelPrecoNegociado = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecos") IsNot DBNull.Value Then
                        ' FlPermitidoRelPrecos sits between FlPermitidoRelPrecoNegociado and
                        ' FlPermitidoRelPrecoVendaMargem. The three names share a stem but map to
                        ' three independent properties.
                        .FlPermitidoRelPrecos = dr("FlPermitidoRelPrecos")
                    Else
                        .FlPermitidoRelPrecos = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecoVendaMargem") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoVendaMargem = dr("FlPermitidoRelPrecoVendaMargem")
                    Else
                        .FlPermitidoRelPrecoVendaMargem = String.Empty
                    End If
                    If dr("FlPermitidoRelRecebimentoVendas") IsNot DBNull.Value Then
                        .FlPermitidoRelRecebimentoVendas = dr("FlPermitidoRelRecebimentoVendas")
                    Else
                        .FlPermitidoRelRecebimentoVendas = String.Empty
                    End If
                    If dr("FlPermitidoRelSugestaoDeCompra") IsNot DBNull.Value Then
                        .FlPermitidoRelSugestaoDeCompra = dr("FlPermitidoRelSugestaoDeCompra")
                    Else
                        .FlPermitidoRelSugestaoDeCompra = String.Empty
                    End If
                    If dr("FlPermitidoRelVeiculos") IsNot DBNull.Value Then
                        .FlPermitidoRelVeiculos = dr("FlPermitidoRelVeiculos")
                    Else
                        .FlPermitidoRelVeiculos = String.Empty
                    End If
                    If dr("FlPermitidoRelVendas") IsNot DBNull.Value Then
                        ' FlPermitidoRelVendas is the last report column. A report flag added
                        ' later needs its own block here and a matching column in the DAL's
                        ' result.
                        .FlPermitidoRelVendas = dr("FlPermitidoRelVendas")
                    Else
                        .FlPermitidoRelVendas = String.Empty
                    End If
                    ' This permission is read from a single _I column only.
                    If dr("FlRBalancete_I") IsNot DBNull.Value Then
                        .FlRBalanceteI = dr("FlRBalancete_I")
                    Else
                        .FlRBalanceteI = String.Empty
                    End If
                    ' The Ic_ columns keep an underscore after the prefix, and their properties
                    ' drop it. Those for CaixaGeral and CartaFrete name the action in the column
                    ' instead of using a suffix.
                    If dr("Ic_AlterarCaixaGeral") IsNot DBNull.Value Then
                        .IcAlterarCaixaGeral = dr("Ic_AlterarCaixaGeral")
                    Else
                        .IcAlterarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_AlterarCartaFrete") IsNot DBNull.Value Then
                        ' Example: Ic_AlterarCartaFrete NULL gives IcAlterarCartaFrete
                        ' String.Empty, while Ic_AlterarCaixaGeral keeps its stored value.
                        .IcAlterarCartaFrete = dr("Ic_AlterarCartaFrete")
                    Else
                        .IcAlterarCartaFrete = String.Empty
                    End If
                    If dr("Ic_ConsultarCaixaGeral") IsNot DBNull.Value Then
                        .IcConsultarCaixaGeral = dr("Ic_ConsultarCaixaGeral")
                    Else
                        .IcConsultarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_ConsultarCartaFrete") IsNot DBNull.Value Then
                        .IcConsultarCartaFrete = dr("Ic_ConsultarCartaFrete")
                    Else
                        .IcConsultarCartaFrete = String.Empty
                    End If
                    If dr("Ic_DefinirLimiteCredito") IsNot DBNull.Value Then
                        ' Ic_DefinirLimiteCredito sits among the CaixaGeral and CartaFrete
                        ' columns. It is a single permission with no Incluir, Consultar or Excluir
                        ' counterpart in this method.
                        .IcDefinirLimiteCredito = dr("Ic_DefinirLimiteCredito")
                    Else
                        .IcDefinirLimiteCredito = String.Empty
                    End If
                    If dr("Ic_ExcluirCaixaGeral") IsNot DBNull.Value Then
                        .IcExcluirCaixaGeral = dr("Ic_ExcluirCaixaGeral")
                    Else
                        .IcExcluirCaixaGeral = String.Empty
                    End If
                    If dr("Ic_ExcluirCartaFrete") IsNot DBNull.Value Then
                        .IcExcluirCartaFrete = dr("Ic_ExcluirCartaFrete")
                    Else
                        .IcExcluirCartaFrete = String.Empty
                    End If
                    If dr("Ic_IncluirCaixaGeral") IsNot DBNull.Value Then
                        ' Each CaixaGeral and CartaFrete action is its own column, so a value in
                        ' Ic_IncluirCaixaGeral does not fill Ic_IncluirCartaFrete.
                        .IcIncluirCaixaGeral = dr("Ic_IncluirCaixaGeral")
                    Else
                        .IcIncluirCaixaGeral = String.Empty
                    End If
                    If dr("Ic_IncluirCartaFrete") IsNot DBNull.Value Then
                        .IcIncluirCartaFrete = dr("Ic_IncluirCartaFrete")
                    Else
                        .IcIncluirCartaFrete = String.Empty
                    End If
                    ' Defaults to False rather than String.Empty, unlike the surrounding Ic_
                    ' columns. A NULL column reaches the caller as False.
                    If dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom")
                    Else
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                    End If
                    ' Back to the String.Empty default for the conciliation and other Ic_Permitido
                    ' columns.
                    If dr("Ic_PermitidoConciliarBanco") IsNot DBNull.Value Then
                        .IcPermitidoConciliarBanco = dr("Ic_PermitidoConciliarBanco")
                    Else
                        .IcPermitidoConciliarBanco = String.Empty
                    End If
                    If dr("Ic_PermitidoConciliarCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitidoConciliarCaixaGeral = dr("Ic_PermitidoConciliarCaixaGeral")
                    Else
                        .IcPermitidoConciliarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_PermitidoCorrigirValorDasSangrias") IsNot DBNull.Value Then
                        ' Example: Ic_PermitidoCorrigirValorDasSangrias NULL gives String.Empty,
                        ' while a NULL in Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom above
                        ' gives False.
                        .IcPermitidoCorrigirValorDasSangrias = dr("Ic_PermitidoCorrigirValorDasSangrias")
                    Else
                        .IcPermitidoCorrigirValorDasSangrias = String.Empty
                    End If
                    If dr("Ic_PermitidoDesconciliarBanco") IsNot DBNull.Value Then
                        .IcPermitidoDesconciliarBanco = dr("Ic_PermitidoDesconciliarBanco")
                    Else
                        .IcPermitidoDesconciliarBanco = String.Empty
                    End If
                    If dr("Ic_PermitidoDesconciliarCaixaGeral") IsNot DBNull.Value Then
                        ' The Conciliar and Desconciliar flags are four separate columns, one
                        ' Banco and one CaixaGeral for each. A value in one does not set any of
                        ' the others.
                        .IcPermitidoDesconciliarCaixaGeral = dr("Ic_PermitidoDesconciliarCaixaGeral")
                    Else
                        .IcPermitidoDesconciliarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_PermitidoVisualizarEstoqueNoInventario") IsNot DBNull.Value Then
                        .IcPermitidoVisualizarEstoqueNoInventario = dr("Ic_PermitidoVisualizarEstoqueNoInventario")
                    Else
                        .IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                    End If
                    If dr("Ic_PermitirConciliarTanques") IsNot DBNull.Value Then
                        ' This column name uses Permitir rather than Permitido, and the literal
                        ' must keep that form for the lookup.
                        .IcPermitirConciliarTanques = dr("Ic_PermitirConciliarTanques")
                    Else
                        .IcPermitirConciliarTanques = String.Empty
                    End If
                    If dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") IsNot DBNull.Value Then
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos")
                    Else
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                    End If
                    If dr("Ic_PermitirTransferirEmbalagem") IsNot DBNull.Value Then
                        .IcPermitirTransferirEmbalagem = dr("Ic_PermitirTransferirEmbalagem")
                    Else
                        .IcPermitirTransferirEmbalagem = String.Empty
                    End If
                    ' Another CStr(0) default: a NULL column gives "0" rather than String.Empty.
                    If dr("Ic_PermitirVerAbastecimentoOutrosNoPDV") IsNot DBNull.Value Then
                        .IcPermitirVerAbastecimentoOutrosNoPDV = dr("Ic_PermitirVerAbastecimentoOutrosNoPDV")
                    Else
                        ' Together with the FlMPermitidoAfericoes default, this makes two
                        ' properties in this method that read "0" after a NULL column.
                        .IcPermitirVerAbastecimentoOutrosNoPDV = CStr(0)
                    End If
                    ' Defaults to False when NULL, like the automatic-coupon flag above.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr("Nm_Usuario") IsNot DBNull.Value Then
                        ' The user name is copied without trimming or any case change. Any spaces
                        ' the database returns stay in NmUsuario.
                        .NmUsuario = dr("Nm_Usuario")
                    Else
                        .NmUsuario = String.Empty
                    End If
                    ' Numeric columns default to 0. For the access level, a NULL column therefore
                    ' looks the same as a stored level of 0.
                    If dr("No_NivelAcessoUsuario") IsNot DBNull.Value Then
                        .NoNivelAcessoUsuario = dr("No_NivelAcessoUsuario")
                    Else
                        .NoNivelAcessoUsuario = 0
                    End If
                    ' Both discount maxima default to 0 when NULL. The caller cannot tell a
                    ' missing value from a stored 0.
                    If dr("Tx_MaximoDescontoCF") IsNot DBNull.Value Then
                        .TxMaximoDescontoCF = dr("Tx_MaximoDescontoCF")
                    Else
                        .TxMaximoDescontoCF = 0
                    End If
                    If dr("Tx_MaximoDescontoItemCF") IsNot DBNull.Value Then
                        ' This method compares neither discount maximum with any limit. Example: a
                        ' stored 150 is assigned as 150.
                        .TxMaximoDescontoItemCF = dr("Tx_MaximoDescontoItemCF")
                    Else
                        .TxMaximoDescontoItemCF = 0
                    End If
                    ' Nm_Funcionario is read from the same row as the user columns, so the query
                    ' must return it alongside them. A NULL gives String.Empty.
                    If dr("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = dr("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    ' This is a single unsuffixed column with the String.Empty default.
                    If dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") IsNot DBNull.Value Then
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
                    Else
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
                    End If
                    ' The FlMEntregador group is read in the order C, E, I, A. Order has no
                    ' effect, because each column is looked up by name.
                    If dr("FlMEntregador_C") IsNot DBNull.Value Then
                        .FlMEntregadorC = dr("FlMEntregador_C")
                    Else
                        .FlMEntregadorC = String.Empty
                    End If
                    If dr("FlMEntregador_E") IsNot DBNull.Value Then
                        .FlMEntregadorE = dr("FlMEntregador_E")
                    Else
                        .FlMEntregadorE = String.Empty
                    End If
                    If dr("FlMEntregador_I") IsNot DBNull.Value Then
                        .FlMEntregadorI = dr("FlMEntregador_I")
                    Else
                        .FlMEntregadorI = String.Empty
                    End If
                    If dr("FlMEntregador_A") IsNot DBNull.Value Then
                        ' FlMEntregadorA is filled last in its group. It is still set before the
                        ' method returns whenever the row maps without error.
                        .FlMEntregadorA = dr("FlMEntregador_A")
                    Else
                        .FlMEntregadorA = String.Empty
                    End If
                    ' These two columns have no suffix; each defaults to String.Empty.
                    If dr("Ic_AndamentoPedido") IsNot DBNull.Value Then
                        .IcAndamentoPedido = dr("Ic_AndamentoPedido")
                    Else
                        .IcAndamentoPedido = String.Empty
                    End If
                    If dr("Ic_ParametroFidelidade") IsNot DBNull.Value Then
                        ' Ic_ParametroFidelidade is a single column. The Ic_ groups that follow it
                        ' each have four suffixed columns.
                        .IcParametroFidelidade = dr("Ic_ParametroFidelidade")
                    Else
                        .IcParametroFidelidade = String.Empty
                    End If
                    ' Ic_RegraPontuacao and the loyalty groups after it are read in the order I,
                    ' A, C, E. Lookup is by name, so this order carries no meaning.
                    If dr("Ic_RegraPontuacao_I") IsNot DBNull.Value Then
                        .IcRegraPontuacaoI = dr("Ic_RegraPontuacao_I")
                    Else
                        .IcRegraPontuacaoI = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_A") IsNot DBNull.Value Then
                        .IcRegraPontuacaoA = dr("Ic_RegraPontuacao_A")
                    Else
                        .IcRegraPontuacaoA = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_C") IsNot DBNull.Value Then
                        .IcRegraPontuacaoC = dr("Ic_RegraPontuacao_C")
                    Else
                        .IcRegraPontuacaoC = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_E") IsNot DBNull.Value Then
                        .IcRegraPontuacaoE = dr("Ic_RegraPontuacao_E")
                    Else
                        .IcRegraPontuacaoE = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_I") IsNot DBNull.Value Then
                        ' Ic_ClienteFidelidade keeps the I, A, C, E order. Example: a NULL in
                        ' Ic_ClienteFidelidade_C leaves only IcClienteFidelidadeC empty.
                        .IcClienteFidelidadeI = dr("Ic_ClienteFidelidade_I")
                    Else
                        .IcClienteFidelidadeI = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_A") IsNot DBNull.Value Then
                        .IcClienteFidelidadeA = dr("Ic_ClienteFidelidade_A")
                    Else
                        .IcClienteFidelidadeA = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_C") IsNot DBNull.Value Then
                        .IcClienteFidelidadeC = dr("Ic_ClienteFidelidade_C")
                    Else
                        .IcClienteFidelidadeC = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_E") IsNot DBNull.Value Then
                        .IcClienteFidelidadeE = dr("Ic_ClienteFidelidade_E")
                    Else
                        .IcClienteFidelidadeE = String.Empty
                    End If
                    ' Four-column group in the I, A, C, E order.
                    If dr("Ic_EtiquetaRFID_I") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDI = dr("Ic_EtiquetaRFID_I")
                    Else
                        .IcEtiquetaRFIDI = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_A") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDA = dr("Ic_EtiquetaRFID_A")
                    Else
                        .IcEtiquetaRFIDA = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_C") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDC = dr("Ic_EtiquetaRFID_C")
                    Else
                        .IcEtiquetaRFIDC = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_E") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDE = dr("Ic_EtiquetaRFID_E")
                    Else
                        .IcEtiquetaRFIDE = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_I") IsNot DBNull.Value Then
                        ' Ic_PontosFidelidade keeps the I, A, C, E order. Nothing here relates it
                        ' to Ic_LancamentoPontoProgramaFidelidade, which is read later as its own
                        ' group.
                        .IcPontosFidelidadeI = dr("Ic_PontosFidelidade_I")
                    Else
                        .IcPontosFidelidadeI = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_A") IsNot DBNull.Value Then
                        .IcPontosFidelidadeA = dr("Ic_PontosFidelidade_A")
                    Else
                        .IcPontosFidelidadeA = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_C") IsNot DBNull.Value Then
                        .IcPontosFidelidadeC = dr("Ic_PontosFidelidade_C")
                    Else
                        .IcPontosFidelidadeC = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_E") IsNot DBNull.Value Then
                        .IcPontosFidelidadeE = dr("Ic_PontosFidelidade_E")
                    Else
                        .IcPontosFidelidadeE = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_I") IsNot DBNull.Value Then
                        .IcResgateFidelidadeI = dr("Ic_ResgateFidelidade_I")
                    Else
                        .IcResgateFidelidadeI = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_A") IsNot DBNull.Value Then
                        ' Example: Ic_ResgateFidelidade_A NULL and Ic_ResgateFidelidade_I holding
                        ' a value give IcResgateFidelidadeA String.Empty and IcResgateFidelidadeI
                        ' the value.
                        .IcResgateFidelidadeA = dr("Ic_ResgateFidelidade_A")
                    Else
                        .IcResgateFidelidadeA = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_C") IsNot DBNull.Value Then
                        .IcResgateFidelidadeC = dr("Ic_ResgateFidelidade_C")
                    Else
                        .IcResgateFidelidadeC = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_E") IsNot DBNull.Value Then
                        .IcResgateFidelidadeE = dr("Ic_ResgateFidelidade_E")
                    Else
                        .IcResgateFidelidadeE = String.Empty
                    End If
                    ' Four-column group in the I, A, C, E order; it is the last one in that order.
                    If dr("Ic_Brinde_I") IsNot DBNull.Value Then
                        .IcBrindeI = dr("Ic_Brinde_I")
                    Else
                        .IcBrindeI = String.Empty
                    End If
                    If dr("Ic_Brinde_A") IsNot DBNull.Value Then
                        .IcBrindeA = dr("Ic_Brinde_A")
                    Else
                        .IcBrindeA = String.Empty
                    End If
                    If dr("Ic_Brinde_C") IsNot DBNull.Value Then
                        .IcBrindeC = dr("Ic_Brinde_C")
                    Else
                        .IcBrindeC = String.Empty
                    End If
                    If dr("Ic_Brinde_E") IsNot DBNull.Value Then
                        .IcBrindeE = dr("Ic_Brinde_E")
                    Else
                        .IcBrindeE = String.Empty
                    End If
                    ' Free text copied as stored. A NULL gives String.Empty.
                    If dr("Ds_VariavelDeAmbiente") IsNot DBNull.Value Then
                        .DsVariavelDeAmbiente = dr("Ds_VariavelDeAmbiente")
                    Else
                        .DsVariavelDeAmbiente = String.Empty
                    End If
                    ' Only the _C column is read for Ic_Abastecimento. Ic_Estoque, Ic_Haver,
                    ' Ic_Inadimplencia, Ic_MovimentoCombustivel, Ic_Pagamento, Ic_Preco,
                    ' Ic_Recebimento and Ic_Resultado below have the same single-_C form.
                    If dr("Ic_Abastecimento_C") IsNot DBNull.Value Then
                        .IcAbastecimentoC = dr("Ic_Abastecimento_C")
                    Else
                        .IcAbastecimentoC = String.Empty
                    End If
                    If dr("Ic_Adquirente_A") IsNot DBNull.Value Then
                        .IcAdquirenteA = dr("Ic_Adquirente_A")
                    Else
                        .IcAdquirenteA = String.Empty
                    End If
                    If dr("Ic_Adquirente_C") IsNot DBNull.Value Then
                        .IcAdquirenteC = dr("Ic_Adquirente_C")
                    Else
                        .IcAdquirenteC = String.Empty
                    End If
                    If dr("Ic_Adquirente_E") IsNot DBNull.Value Then
                        .IcAdquirenteE = dr("Ic_Adquirente_E")
                    Else
                        .IcAdquirenteE = String.Empty
                    End If
                    If dr("Ic_Adquirente_I") IsNot DBNull.Value Then
                        .IcAdquirenteI = dr("Ic_Adquirente_I")
                    Else
                        .IcAdquirenteI = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_A") IsNot DBNull.Value Then
                        ' Example: Ic_ChequeTroco_A and _C holding values, with _E and _I NULL,
                        ' give IcChequeTrocoA and IcChequeTrocoC those values and the other two
                        ' String.Empty.
                        .IcChequeTrocoA = dr("Ic_ChequeTroco_A")
                    Else
                        .IcChequeTrocoA = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_C") IsNot DBNull.Value Then
                        .IcChequeTrocoC = dr("Ic_ChequeTroco_C")
                    Else
                        .IcChequeTrocoC = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_E") IsNot DBNull.Value Then
                        .IcChequeTrocoE = dr("Ic_ChequeTroco_E")
                    Else
                        .IcChequeTrocoE = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_I") IsNot DBNull.Value Then
                        .IcChequeTrocoI = dr("Ic_ChequeTroco_I")
                    Else
                        .IcChequeTrocoI = String.Empty
                    End If
                    ' Ic_ConciliacaoCartao has only _A and _C columns. Ic_GradeComissao below has
                    ' the same pair.
                    If dr("Ic_ConciliacaoCartao_A") IsNot DBNull.Value Then
                        .IcConciliacaoCartaoA = dr("Ic_ConciliacaoCartao_A")
                    Else
                        .IcConciliacaoCartaoA = String.Empty
                    End If
                    If dr("Ic_ConciliacaoCartao_C") IsNot DBNull.Value Then
                        .IcConciliacaoCartaoC = dr("Ic_ConciliacaoCartao_C")
                    Else
                        .IcConciliacaoCartaoC = String.Empty
                    End If
                    ' Four-column group with the String.Empty default.
                    If dr("Ic_Ctrc_A") IsNot DBNull.Value Then
                        .IcCtrcA = dr("Ic_Ctrc_A")
                    Else
                        .IcCtrcA = String.Empty
                    End If
                    If dr("Ic_Ctrc_C") IsNot DBNull.Value Then
                        .IcCtrcC = dr("Ic_Ctrc_C")
                    Else
                        .IcCtrcC = String.Empty
                    End If
                    If dr("Ic_Ctrc_E") IsNot DBNull.Value Then
                        .IcCtrcE = dr("Ic_Ctrc_E")
                    Else
                        .IcCtrcE = String.Empty
                    End If
                    If dr("Ic_Ctrc_I") IsNot DBNull.Value Then
                        .IcCtrcI = dr("Ic_Ctrc_I")
                    Else
                        .IcCtrcI = String.Empty
                    End If
                    If dr("Ic_Deposito_A") IsNot DBNull.Value Then
                        ' Ic_Deposito has the four-suffix form and the String.Empty default, so a
                        ' NULL in any of its columns reaches the caller as an empty string.
                        .IcDepositoA = dr("Ic_Deposito_A")
                    Else
                        .IcDepositoA = String.Empty
                    End If
                    If dr("Ic_Deposito_C") IsNot DBNull.Value Then
                        .IcDepositoC = dr("Ic_Deposito_C")
                    Else
                        .IcDepositoC = String.Empty
                    End If
                    If dr("Ic_Deposito_E") IsNot DBNull.Value Then
                        .IcDepositoE = dr("Ic_Deposito_E")
                    Else
                        .IcDepositoE = String.Empty
                    End If
                    If dr("Ic_Deposito_I") IsNot DBNull.Value Then
                        .IcDepositoI = dr("Ic_Deposito_I")
                    Else
                        .IcDepositoI = String.Empty
                    End If
                    If dr("Ic_Estoque_C") IsNot DBNull.Value Then
                        .IcEstoqueC = dr("Ic_Estoque_C")
                    Else
                        .IcEstoqueC = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_A") IsNot DBNull.Value Then
                        ' Ic_EventoFolhaPagamento and Ic_FolhaPagamento below are separate
                        ' four-column groups whose names share a stem. Each property is filled
                        ' from its own column.
                        .IcEventoFolhaPagamentoA = dr("Ic_EventoFolhaPagamento_A")
                    Else
                        .IcEventoFolhaPagamentoA = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_C") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoC = dr("Ic_EventoFolhaPagamento_C")
                    Else
                        .IcEventoFolhaPagamentoC = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_E") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoE = dr("Ic_EventoFolhaPagamento_E")
                    Else
                        .IcEventoFolhaPagamentoE = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_I") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoI = dr("Ic_EventoFolhaPagamento_I")
                    Else
                        .IcEventoFolhaPagamentoI = String.Empty
                    End If
                    ' This column has no suffix.
                    If dr("Ic_ExportacaoArquivoFiscal") IsNot DBNull.Value Then
                        .IcExportacaoArquivoFiscal = dr("Ic_ExportacaoArquivoFiscal")
                    Else
                        .IcExportacaoArquivoFiscal = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_A") IsNot DBNull.Value Then
                        .IcFolhaPagamentoA = dr("Ic_FolhaPagamento_A")
                    Else
                        .IcFolhaPagamentoA = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_C") IsNot DBNull.Value Then
                        .IcFolhaPagamentoC = dr("Ic_FolhaPagamento_C")
                    Else
                        .IcFolhaPagamentoC = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_E") IsNot DBNull.Value Then
                        .IcFolhaPagamentoE = dr("Ic_FolhaPagamento_E")
                    Else
                        .IcFolhaPagamentoE = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_I") IsNot DBNull.Value Then
                        .IcFolhaPagamentoI = dr("Ic_FolhaPagamento_I")
                    Else
                        .IcFolhaPagamentoI = String.Empty
                    End If
                    If dr("Ic_GradeComissao_A") IsNot DBNull.Value Then
                        .IcGradeComissaoA = dr("Ic_GradeComissao_A")
                    Else
                        .IcGradeComissaoA = String.Empty
                    End If
                    If dr("Ic_GradeComissao_C") IsNot DBNull.Value Then
                        .IcGradeComissaoC = dr("Ic_GradeComissao_C")
                    Else
                        .IcGradeComissaoC = String.Empty
                    End If
                    If dr("Ic_Haver_C") IsNot DBNull.Value Then
                        .IcHaverC = dr("Ic_Haver_C")
                    Else
                        .IcHaverC = String.Empty
                    End If
                    If dr("Ic_Inadimplencia_C") IsNot DBNull.Value Then
                        .IcInadimplenciaC = dr("Ic_Inadimplencia_C")
                    Else
                        .IcInadimplenciaC = String.Empty
                    End If
                    ' This column has no suffix.
                    If dr("Ic_InformacoesGerenciaisEResultado") IsNot DBNull.Value Then
                        .IcInformacoesGerenciaisEResultado = dr("Ic_InformacoesGerenciaisEResultado")
                    Else
                        .IcInformacoesGerenciaisEResultado = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_A") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeA = dr("Ic_LancamentoPontoProgramaFidelidade_A")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeA = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_C") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeC = dr("Ic_LancamentoPontoProgramaFidelidade_C")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeC = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_E") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeE = dr("Ic_LancamentoPontoProgramaFidelidade_E")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeE = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_I") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeI = dr("Ic_LancamentoPontoProgramaFidelidade_I")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeI = String.Empty
                    End If
                    If dr("Ic_MovimentoCombustivel_C") IsNot DBNull.Value Then
                        .IcMovimentoCombustivelC = dr("Ic_MovimentoCombustivel_C")
                    Else
                        .IcMovimentoCombustivelC = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_A") IsNot DBNull.Value Then
                        ' Example: a NULL in Ic_NegociacaoPreco_I gives IcNegociacaoPrecoI
                        ' String.Empty. FlPermitidoRelPrecoNegociado, read earlier from its own
                        ' column, is unaffected.
                        .IcNegociacaoPrecoA = dr("Ic_NegociacaoPreco_A")
                    Else
                        .IcNegociacaoPrecoA = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_C") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoC = dr("Ic_NegociacaoPreco_C")
                    Else
                        .IcNegociacaoPrecoC = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_E") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoE = dr("Ic_NegociacaoPreco_E")
                    Else
                        .IcNegociacaoPrecoE = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_I") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoI = dr("Ic_NegociacaoPreco_I")
                    Else
                        .IcNegociacaoPrecoI = String.Empty
                    End If
                    If dr("Ic_Pagamento_C") IsNot DBNull.Value Then
                        .IcPagamentoC = dr("Ic_Pagamento_C")
                    Else
                        .IcPagamentoC = String.Empty
                    End If
                    If dr("Ic_Preco_C") IsNot DBNull.Value Then
                        ' Ic_Pagamento_C, Ic_Preco_C and Ic_Recebimento_C are three single _C
                        ' columns in a row, and each maps to a property ending in C.
                        .IcPrecoC = dr("Ic_Preco_C")
                    Else
                        .IcPrecoC = String.Empty
                    End If
                    If dr("Ic_Recebimento_C") IsNot DBNull.Value Then
                        .IcRecebimentoC = dr("Ic_Recebimento_C")
                    Else
                        .IcRecebimentoC = String.Empty
                    End If
                    If dr("Ic_Receita_A") IsNot DBNull.Value Then
                        .IcReceitaA = dr("Ic_Receita_A")
                    Else
                        .IcReceitaA = String.Empty
                    End If
                    If dr("Ic_Receita_C") IsNot DBNull.Value Then
                        .IcReceitaC = dr("Ic_Receita_C")
                    Else
                        .IcReceitaC = String.Empty
                    End If
                    If dr("Ic_Receita_E") IsNot DBNull.Value Then
                        .IcReceitaE = dr("Ic_Receita_E")
                    Else
                        .IcReceitaE = String.Empty
                    End If
                    If dr("Ic_Receita_I") IsNot DBNull.Value Then
                        .IcReceitaI = dr("Ic_Receita_I")
                    Else
                        .IcReceitaI = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_A") IsNot DBNull.Value Then
                        ' Ic_ResgateCheque is separate from Ic_ResgateFidelidade above. The shared
                        ' Resgate stem does not link their values.
                        .IcResgateChequeA = dr("Ic_ResgateCheque_A")
                    Else
                        .IcResgateChequeA = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_C") IsNot DBNull.Value Then
                        .IcResgateChequeC = dr("Ic_ResgateCheque_C")
                    Else
                        .IcResgateChequeC = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_E") IsNot DBNull.Value Then
                        .IcResgateChequeE = dr("Ic_ResgateCheque_E")
                    Else
                        .IcResgateChequeE = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_I") IsNot DBNull.Value Then
                        .IcResgateChequeI = dr("Ic_ResgateCheque_I")
                    Else
                        .IcResgateChequeI = String.Empty
                    End If
                    If dr("Ic_Resultado_C") IsNot DBNull.Value Then
                        .IcResultadoC = dr("Ic_Resultado_C")
                    Else
                        .IcResultadoC = String.Empty
                    End If
                    If dr("Ic_Saque_A") IsNot DBNull.Value Then
                        ' Ic_Saque is the last four-column group. The blocks after it each read a
                        ' single column.
                        .IcSaqueA = dr("Ic_Saque_A")
                    Else
                        .IcSaqueA = String.Empty
                    End If
                    If dr("Ic_Saque_C") IsNot DBNull.Value Then
                        .IcSaqueC = dr("Ic_Saque_C")
                    Else
                        .IcSaqueC = String.Empty
                    End If
                    If dr("Ic_Saque_E") IsNot DBNull.Value Then
                        .IcSaqueE = dr("Ic_Saque_E")
                    Else
                        .IcSaqueE = String.Empty
                    End If
                    If dr("Ic_Saque_I") IsNot DBNull.Value Then
                        .IcSaqueI = dr("Ic_Saque_I")
                    Else
                        .IcSaqueI = String.Empty
                    End If
                    ' A NULL column becomes 0 days. Unlike the flags, this value is numeric, so
                    ' the default is 0 and not String.Empty.
                    If dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce") IsNot DBNull.Value Then
                        ' No range check is made. Example: a stored 30 gives 30, and a stored
                        ' negative number is passed on unchanged.
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce")
                    Else
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                    End If
                    ' The FechamentoCartao permissions use action names (Incluir, Alterar,
                    ' Consultar, Excluir) instead of suffixes, like the CaixaGeral and CartaFrete
                    ' columns above.
                    If dr("Ic_IncluirFechamentoCartao") IsNot DBNull.Value Then
                        .IcIncluirFechamentoCartao = dr("Ic_IncluirFechamentoCartao")
                    Else
                        .IcIncluirFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_AlterarFechamentoCartao") IsNot DBNull.Value Then
                        .IcAlterarFechamentoCartao = dr("Ic_AlterarFechamentoCartao")
                    Else
                        .IcAlterarFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_ConsultarFechamentoCartao") IsNot DBNull.Value Then
                        ' Example: Ic_ConsultarFechamentoCartao with a value and
                        ' Ic_IncluirFechamentoCartao NULL give IcConsultarFechamentoCartao the
                        ' value and IcIncluirFechamentoCartao String.Empty.
                        .IcConsultarFechamentoCartao = dr("Ic_ConsultarFechamentoCartao")
                    Else
                        .IcConsultarFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_ExcluirFechamentoCartao") IsNot DBNull.Value Then
                        .IcExcluirFechamentoCartao = dr("Ic_ExcluirFechamentoCartao")
                    Else
                        .IcExcluirFechamentoCartao = String.Empty
                    End If
                    ' The Nfce permissions are single unsuffixed columns, each defaulting to
                    ' String.Empty.
                    If dr("Ic_ExcluirItemDeNfce") IsNot DBNull.Value Then
                        .IcExcluirItemDeNfce = dr("Ic_ExcluirItemDeNfce")
                    Else
                        .IcExcluirItemDeNfce = String.Empty
                    End If
                    If dr("Ic_CancelarNfce") IsNot DBNull.Value Then
                        .IcCancelarNfce = dr("Ic_CancelarNfce")
                    Else
                        .IcCancelarNfce = String.Empty
                    End If
                    If dr("Ic_InutilizarNfce") IsNot DBNull.Value Then
                        .IcInutilizarNfce = dr("Ic_InutilizarNfce")
                    Else
                        .IcInutilizarNfce = String.Empty
                    End If
                    If dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") IsNot DBNull.Value Then
                        ' This is another unsuffixed Ic_Permitido column, read after the Nfce
                        ' columns rather than with the Ic_Permitido group above. Its position has
                        ' no effect on the result.
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial")
                    Else
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
                    End If
                    ' A NULL gives 0. The checksum is loaded as stored; nothing here recomputes or
                    ' compares it.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        ' This is the last column copied. After it, the With block and the If
                        ' block end, the Finally block runs, and the Return after End Try hands
                        ' back the filled object.
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' Every failure reaches the caller, including the permission refusal, an unknown
            ' column name and a failed conversion. The Finally block runs before the exception
            ' leaves the method.
            Throw ex
        Finally
            ' Runs on every exit from the Try: success, no row, refused permission and read
            ' errors. The connection is closed before the reader.
            BDados.FecharConexao()
            ' dr is Nothing when the method failed before the query ran, and this check covers
            ' that case.
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Nothing when no row matched. Otherwise this is a fully filled UsuarioBO, because every
        ' column above gets either its value or a default.
        Return bo
    End Function

#End Region

End Class
