' Finds one user row and copies it, column by column, into a new UsuarioBO that goes back to the
' caller. ObterUsuario first rejects a call with no search key. It then opens the connection held
' in BDados and goes on only when _acessoPermitido("Consultar") returns True. Only then does it
' ask the data access object built by FabricaDeDados for a reader. Each value passes through one
' repeated pattern: a DBNull test, then either a late-bound assignment or a fixed default, applied
' inside a With block on the new object, which is given the same BDados as this instance. A
' Finally block closes the connection and the reader however the Try ends, and every exception is
' rethrown to the caller.
Partial Public Class UsuarioBP

#Region "Consultar"

    ''' <summary>
    ''' Loads one user account with its permission flags and limits, searching by person code, user
    ''' name or employee code. The caller must hold read permission on the user table. Returns
    ''' Nothing when no account matches, and throws when no search criterion is given.
    ''' </summary>
    Public Function ObterUsuario(ByRef CdPessoaUsuaria As Integer, ByRef NmUsuario As String, ByRef CdFuncionario As Integer) As UsuarioBO

        ' At least one search criterion must be given: a nonzero person code, a nonzero employee
        ' code or a non-empty user name. In Visual Basic the = operator treats a Nothing string as
        ' equal to String.Empty, so a Nothing name also counts as not given. Negative codes pass
        ' this check.
        If CdPessoaUsuaria = 0 AndAlso CdFuncionario = 0 AndAlso NmUsuario = String.Empty Then

            ' Thrown outside the Try, so no connection is open yet and the Finally block does not
            ' run.
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")

        End If

        ' The data access object is created before the Try; if the factory throws, no connection
        ' has been opened.
        Dim oBanco As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL

        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained.
        Dim oReader As Data.Common.DbDataReader = Nothing
        ' Stays Nothing unless a row is read, which is how "not found" reaches the caller.
        Dim oUsuarioBO As UsuarioBO = Nothing

        ' All the work that needs the open connection sits in this one Try, so a single Finally
        ' covers it. oReader and oUsuarioBO are declared above it so that the Finally block and
        ' the Return after End Try can still reach them.
        Try

            ' The connection is opened inside the Try, so the Finally block closes it on every
            ' exit path, including a denied permission and a failed query. The argument check
            ' above runs before this and needs no cleanup because nothing has been opened yet.
            BDados.AbrirConexao()

            ' The permission check comes after the connection is opened but before any query, so a
            ' caller without "Consultar" rights never gets a row. The ErroGenericoException goes
            ' out through the Catch to the caller, and the connection is still closed.
            If Not _acessoPermitido("Consultar") Then
                ' The missing-criterion check above throws a plain Exception before the Try, but
                ' this one throws ErroGenericoException, so a caller can catch the two failures
                ' apart by type. It passes through the Catch, which rethrows it. The Finally block
                ' then closes the connection while oReader is still Nothing.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a tabela 'Usuario'")
            End If

            ' All three criteria are passed on as received, including the zero or empty ones. The
            ' data access layer decides how they are combined into a filter. The reader it returns
            ' must contain every column named below.
            oReader = oBanco._obterUsuario(BDados, CdPessoaUsuaria, NmUsuario, CdFuncionario)

            ' Only the first row is used. If the criteria match more than one account, the other
            ' rows are ignored and the result depends on the order the query returns them in. When
            ' no row matches, the method returns Nothing instead of throwing.
            If oReader.Read = True Then

                ' The new object is given this instance's BDados, so it works with the same data
                ' access object.
                Dim oNovoUsuarioBO As New UsuarioBO(BDados)
                ' Inside this With block a name that starts with a dot refers to oNovoUsuarioBO,
                ' so each assignment below sets a property of the new object. A name without the
                ' dot would mean a local, a parameter or a member of this UsuarioBP instead.
                With oNovoUsuarioBO
                    ' Every column below follows the same rule. A database NULL becomes a fixed
                    ' default: 0 for codes and counters, String.Empty for most flags, and False or
                    ' Decimal.Zero for a few. Any other value is assigned through late binding, so
                    ' a value that cannot convert to the property type raises InvalidCastException
                    ' at run time. Columns are looked up by name, so the order of these blocks
                    ' does not matter. A name missing from the result set makes Item throw
                    ' IndexOutOfRangeException, so adding or renaming a column means changing the
                    ' query and this mapping together.
                    If oReader.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        ' The leading dot makes this the CdFuncionario property of the new object,
                        ' not the parameter of the same name, and this method's own code never
                        ' writes to the parameter. Example: a search by user name alone passes
                        ' CdFuncionario 0, and a row whose Cd_Funcionario holds 12 sets the
                        ' property to 12 while the parameter is left alone here.
                        .CdFuncionario = oReader.Item("Cd_Funcionario")
                    Else : .CdFuncionario = 0 : End If


                    ' A NULL person code becomes 0, the same value the argument check treats as
                    ' "not given". A returned 0 therefore cannot be told apart from a missing
                    ' value.
                    If oReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' When the search was by user name or employee code, this is the step that
                        ' gives the caller the row's person code. A call with CdPessoaUsuaria 0
                        ' and a matching name gets the stored code back in the property, or 0 if
                        ' the column is NULL.
                        .CdPessoaUsuaria = oReader.Item("Cd_PessoaUsuaria")
                    Else : .CdPessoaUsuaria = 0 : End If

                    ' Cd_Usuario is read from the row but is not one of the search criteria of
                    ' this method.
                    If oReader.Item("Cd_Usuario") IsNot DBNull.Value Then
                        ' Each block reads its column twice through Item, once for the DBNull test
                        ' and once for the value, and both reads use the same string literal.
                        ' Changing one literal without the other splits the test and the read
                        ' between two names.
                        .CdUsuario = oReader.Item("Cd_Usuario")
                    Else : .CdUsuario = 0 : End If

                    ' The stored value is copied unchanged; nothing here decodes it or compares it
                    ' with any input.
                    If oReader.Item("Ds_CriptoSenha") IsNot DBNull.Value Then
                        ' A NULL in Ds_CriptoSenha and a stored empty string both leave
                        ' DsCriptoSenha as String.Empty, so code that receives the object cannot
                        ' tell those two cases apart.
                        .DsCriptoSenha = oReader.Item("Ds_CriptoSenha")
                    Else : .DsCriptoSenha = String.Empty : End If

                    ' A single column with no suffix, unlike the grouped flags that follow.
                    If oReader.Item("Fl_DescontoAbastecimento") IsNot DBNull.Value Then
                        ' Only a DBNull value takes the Else branch. A stored empty string or a
                        ' stored zero is not NULL, so it goes through the late-bound assignment
                        ' unchanged.
                        .FlDescontoAbastecimento = oReader.Item("Fl_DescontoAbastecimento")
                    Else : .FlDescontoAbastecimento = String.Empty : End If

                    ' From here most flags come in groups of four columns that share a stem and
                    ' end in _A, _C, _E and _I. The underscore is dropped in the property name, so
                    ' FlCBancos_A goes into FlCBancosA. NULL becomes String.Empty for each of
                    ' them.
                    If oReader.Item("FlCBancos_A") IsNot DBNull.Value Then
                        ' The four columns of a group are tested one by one, so a row may hold any
                        ' mix of NULL and set values. For instance, NULL in FlCBancos_A and a
                        ' value in FlCBancos_C gives FlCBancosA String.Empty and FlCBancosC that
                        ' value.
                        .FlCBancosA = oReader.Item("FlCBancos_A")
                    Else : .FlCBancosA = String.Empty : End If

                    ' This literal is spelled FlcBancos_C with a lower-case c, unlike FlCBancos_A
                    ' and FlCBancos_I. The lookup succeeds only if the data provider matches this
                    ' exact spelling to a column of the result set.
                    If oReader.Item("FlcBancos_C") IsNot DBNull.Value Then
                        ' Visual Basic identifiers ignore case, so .FlcBancosC names the same
                        ' property however its declaration capitalises it. Only the text inside
                        ' the quotes reaches the data provider.
                        .FlcBancosC = oReader.Item("FlcBancos_C")
                    Else : .FlcBancosC = String.Empty : End If

                    If oReader.Item("FlcBancos_E") IsNot DBNull.Value Then
                        ' The spelling matches the _C block above, lower-case c in both the
                        ' literal and the property name. Recasing the property name here changes
                        ' nothing at run time, but recasing the column literal changes what the
                        ' provider is asked to find.
                        .FlcBancosE = oReader.Item("FlcBancos_E")
                    Else : .FlcBancosE = String.Empty : End If

                    ' IsNot DBNull.Value is a reference test against the single shared DBNull
                    ' instance, which the reader returns for every NULL. A column holding any real
                    ' value never matches it, so a non-null row value always takes the first
                    ' branch.
                    If oReader.Item("FlCBancos_I") IsNot DBNull.Value Then
                        .FlCBancosI = oReader.Item("FlCBancos_I")
                    Else : .FlCBancosI = String.Empty : End If


                    ' The FlCBicos group has the same _A, _C, _E and _I layout. Unlike the
                    ' FlCBancos group, all four of its literals use the same capitalisation.
                    If oReader.Item("FlCBicos_A") IsNot DBNull.Value Then
                        .FlCBicosA = oReader.Item("FlCBicos_A")
                    Else : .FlCBicosA = String.Empty : End If

                    If oReader.Item("FlCBicos_C") IsNot DBNull.Value Then
                        .FlCBicosC = oReader.Item("FlCBicos_C")
                    Else : .FlCBicosC = String.Empty : End If

                    If oReader.Item("FlCBicos_E") IsNot DBNull.Value Then
                        .FlCBicosE = oReader.Item("FlCBicos_E")
                    Else : .FlCBicosE = String.Empty : End If

                    If oReader.Item("FlCBicos_I") IsNot DBNull.Value Then
                        ' Example: a row with FlCBicos_I NULL and the other three columns set
                        ' leaves only FlCBicosI at String.Empty. One column's fallback never
                        ' affects its neighbours.
                        .FlCBicosI = oReader.Item("FlCBicos_I")
                    Else : .FlCBicosI = String.Empty : End If


                    ' Every one of the four literals in this group starts with FlcCarCob and a
                    ' lower-case c, so all four depend on how the provider matches that spelling.
                    If oReader.Item("FlcCarCob_A") IsNot DBNull.Value Then
                        .FlcCarCobA = oReader.Item("FlcCarCob_A")
                    Else : .FlcCarCobA = String.Empty : End If

                    If oReader.Item("FlcCarCob_C") IsNot DBNull.Value Then
                        .FlcCarCobC = oReader.Item("FlcCarCob_C")
                    Else : .FlcCarCobC = String.Empty : End If

                    If oReader.Item("FlcCarCob_E") IsNot DBNull.Value Then
                        ' If FlcCarCob_E holds a value that cannot be converted to the type of
                        ' FlcCarCobE, the exception stops the mapping at this block. The columns
                        ' after it are never read for that call.
                        .FlcCarCobE = oReader.Item("FlcCarCob_E")
                    Else : .FlcCarCobE = String.Empty : End If

                    If oReader.Item("FlcCarCob_I") IsNot DBNull.Value Then
                        .FlcCarCobI = oReader.Item("FlcCarCob_I")
                    Else : .FlcCarCobI = String.Empty : End If


                    ' Adding a column to a group means writing a new block of this same shape here
                    ' and returning the column from _obterUsuario. Nothing in this method loops
                    ' over the reader's columns, so an extra column that is not mapped here never
                    ' reaches the object.
                    If oReader.Item("FlCCartao_A") IsNot DBNull.Value Then
                        .FlCCartaoA = oReader.Item("FlCCartao_A")
                    Else : .FlCCartaoA = String.Empty : End If

                    If oReader.Item("FlCCartao_C") IsNot DBNull.Value Then
                        .FlCCartaoC = oReader.Item("FlCCartao_C")
                    Else : .FlCCartaoC = String.Empty : End If

                    If oReader.Item("FlCCartao_E") IsNot DBNull.Value Then
                        .FlCCartaoE = oReader.Item("FlCCartao_E")
                    Else : .FlCCartaoE = String.Empty : End If

                    If oReader.Item("FlCCartao_I") IsNot DBNull.Value Then
                        ' Example: a stored FlCCartao_I value goes into FlCCartaoI, and a NULL
                        ' gives String.Empty. After this block all four FlCCartao properties have
                        ' been assigned one way or the other.
                        .FlCCartaoI = oReader.Item("FlCCartao_I")
                    Else : .FlCCartaoI = String.Empty : End If


                    If oReader.Item("FlCCliente_A") IsNot DBNull.Value Then
                        .FlCClienteA = oReader.Item("FlCCliente_A")
                    Else : .FlCClienteA = String.Empty : End If

                    If oReader.Item("FlCCliente_C") IsNot DBNull.Value Then
                        .FlCClienteC = oReader.Item("FlCCliente_C")
                    Else : .FlCClienteC = String.Empty : End If

                    If oReader.Item("FlCCliente_E") IsNot DBNull.Value Then
                        .FlCClienteE = oReader.Item("FlCCliente_E")
                    Else : .FlCClienteE = String.Empty : End If

                    If oReader.Item("FlCCliente_I") IsNot DBNull.Value Then
                        ' After this block every property of the FlCCliente group has been given
                        ' either the row's value or String.Empty. No property in the group keeps
                        ' whatever value the new UsuarioBO had before.
                        .FlCClienteI = oReader.Item("FlCCliente_I")
                    Else : .FlCClienteI = String.Empty : End If

                    ' These client columns exist only with the _I suffix, outside the four-column
                    ' group above.
                    If oReader.Item("FlcClienteCobBloq_I") IsNot DBNull.Value Then
                        ' Capitalisation differs within this run of client columns:
                        ' FlcClienteCobBloq_I and FlcClienteCom_I use a lower-case c, while
                        ' FlCClienteCred_I uses an upper-case one. Each literal has to match its
                        ' column as the provider compares names.
                        .FlcClienteCobBloqI = oReader.Item("FlcClienteCobBloq_I")
                    Else : .FlcClienteCobBloqI = String.Empty : End If

                    If oReader.Item("FlcClienteCom_I") IsNot DBNull.Value Then
                        .FlcClienteComI = oReader.Item("FlcClienteCom_I")
                    Else : .FlcClienteComI = String.Empty : End If

                    If oReader.Item("FlCClienteCred_I") IsNot DBNull.Value Then
                        .FlCClienteCredI = oReader.Item("FlCClienteCred_I")
                    Else : .FlCClienteCredI = String.Empty : End If

                    If oReader.Item("FlCClienteLibCredito_I") IsNot DBNull.Value Then
                        ' A NULL here gives String.Empty, like its client neighbours. Only a
                        ' DBNull changes the outcome, so a stored value of any kind is passed
                        ' through to the setter.
                        .FlCClienteLibCreditoI = oReader.Item("FlCClienteLibCredito_I")
                    Else : .FlCClienteLibCreditoI = String.Empty : End If

                    If oReader.Item("FlCClienteLibVendaCupomAssinado_I") IsNot DBNull.Value Then
                        ' This is the longest name in the client run. The literal and the property
                        ' name differ only by the underscore before I, as in every suffixed block.
                        .FlCClienteLibVendaCupomAssinadoI = oReader.Item("FlCClienteLibVendaCupomAssinado_I")
                    Else : .FlCClienteLibVendaCupomAssinadoI = String.Empty : End If

                    ' The FlCConBan group follows straight on from the client columns with no
                    ' separating blank line. It still keeps the four-block layout and the
                    ' String.Empty fallback.
                    If oReader.Item("FlCConBan_A") IsNot DBNull.Value Then
                        .FlCConBanA = oReader.Item("FlCConBan_A")
                    Else : .FlCConBanA = String.Empty : End If

                    If oReader.Item("FlCConBan_C") IsNot DBNull.Value Then
                        .FlCConBanC = oReader.Item("FlCConBan_C")
                    Else : .FlCConBanC = String.Empty : End If

                    If oReader.Item("FlCConBan_E") IsNot DBNull.Value Then
                        .FlCConBanE = oReader.Item("FlCConBan_E")
                    Else : .FlCConBanE = String.Empty : End If

                    If oReader.Item("FlCConBan_I") IsNot DBNull.Value Then
                        ' Example: FlCConBan_I NULL with FlCConBan_A set leaves FlCConBanI empty
                        ' and FlCConBanA holding the row value. The blocks of a group do not read
                        ' each other.
                        .FlCConBanI = oReader.Item("FlCConBan_I")
                    Else : .FlCConBanI = String.Empty : End If


                    ' Columns ending in _U stand alone; this stem has no _A, _C, _E or _I columns.
                    If oReader.Item("FlcCondEspecialPreco_U") IsNot DBNull.Value Then
                        ' The Else branch runs when the column is present and holds DBNull, not
                        ' when it is absent. An absent column throws inside the If test before
                        ' either branch is chosen.
                        .FlcCondEspecialPrecoU = oReader.Item("FlcCondEspecialPreco_U")
                    Else : .FlcCondEspecialPrecoU = String.Empty : End If

                    ' The FlCFornecedor group has the same four-column shape. Its literals all use
                    ' an upper-case C after Fl.
                    If oReader.Item("FlCFornecedor_A") IsNot DBNull.Value Then
                        .FlCFornecedorA = oReader.Item("FlCFornecedor_A")
                    Else : .FlCFornecedorA = String.Empty : End If

                    If oReader.Item("FlCFornecedor_C") IsNot DBNull.Value Then
                        .FlCFornecedorC = oReader.Item("FlCFornecedor_C")
                    Else : .FlCFornecedorC = String.Empty : End If

                    If oReader.Item("FlCFornecedor_E") IsNot DBNull.Value Then
                        .FlCFornecedorE = oReader.Item("FlCFornecedor_E")
                    Else : .FlCFornecedorE = String.Empty : End If

                    If oReader.Item("FlCFornecedor_I") IsNot DBNull.Value Then
                        ' This is the last FlCFornecedor block. Once it runs, all four supplier
                        ' properties are set, either to a row value or to String.Empty.
                        .FlCFornecedorI = oReader.Item("FlCFornecedor_I")
                    Else : .FlCFornecedorI = String.Empty : End If

                    ' The FlCFuncionario group starts here. These are flag columns of the user row
                    ' and are separate from Cd_Funcionario, which is mapped near the top of the
                    ' block.
                    If oReader.Item("FlCFuncionario_A") IsNot DBNull.Value Then
                        .FlCFuncionarioA = oReader.Item("FlCFuncionario_A")
                    Else : .FlCFuncionarioA = String.Empty : End If

                    If oReader.Item("FlCFuncionario_C") IsNot DBNull.Value Then
                        .FlCFuncionarioC = oReader.Item("FlCFuncionario_C")
                    Else : .FlCFuncionarioC = String.Empty : End If

                    If oReader.Item("FlCFuncionario_E") IsNot DBNull.Value Then
                        .FlCFuncionarioE = oReader.Item("FlCFuncionario_E")
                    Else : .FlCFuncionarioE = String.Empty : End If

                    If oReader.Item("FlCFuncionario_I") IsNot DBNull.Value Then
                        ' Example: a row whose FlCFuncionario_I is NULL gives FlCFuncionarioI
                        ' String.Empty even when Cd_Funcionario holds a real code. The two columns
                        ' are tested independently.
                        .FlCFuncionarioI = oReader.Item("FlCFuncionario_I")
                    Else : .FlCFuncionarioI = String.Empty : End If


                    ' This is a lone _I column whose stem appears in no other block of this
                    ' mapping. A NULL gives String.Empty.
                    If oReader.Item("FlCLiberarLimiteCreditoAcimaValorPadrao_I") IsNot DBNull.Value Then
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = oReader.Item("FlCLiberarLimiteCreditoAcimaValorPadrao_I")
                    Else : .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty : End If

                    ' The FlCPonVen group has the usual four blocks. As everywhere else, a missing
                    ' column throws, while a NULL one falls back to String.Empty.
                    If oReader.Item("FlCPonVen_A") IsNot DBNull.Value Then
                        .FlCPonVenA = oReader.Item("FlCPonVen_A")
                    Else : .FlCPonVenA = String.Empty : End If

                    If oReader.Item("FlCPonVen_C") IsNot DBNull.Value Then
                        .FlCPonVenC = oReader.Item("FlCPonVen_C")
                    Else : .FlCPonVenC = String.Empty : End If

                    If oReader.Item("FlCPonVen_E") IsNot DBNull.Value Then
                        .FlCPonVenE = oReader.Item("FlCPonVen_E")
                    Else : .FlCPonVenE = String.Empty : End If

                    If oReader.Item("FlCPonVen_I") IsNot DBNull.Value Then
                        ' This is the last of the FlCPonVen blocks. The assigned value comes from
                        ' the same Item call by name as its test, so the order of these four does
                        ' not matter.
                        .FlCPonVenI = oReader.Item("FlCPonVen_I")
                    Else : .FlCPonVenI = String.Empty : End If

                    ' The FlCProdutos group follows the same rules: each column is tested on its
                    ' own, with a String.Empty fallback.
                    If oReader.Item("FlCProdutos_A") IsNot DBNull.Value Then
                        .FlCProdutosA = oReader.Item("FlCProdutos_A")
                    Else : .FlCProdutosA = String.Empty : End If

                    If oReader.Item("FlCProdutos_C") IsNot DBNull.Value Then
                        .FlCProdutosC = oReader.Item("FlCProdutos_C")
                    Else : .FlCProdutosC = String.Empty : End If

                    If oReader.Item("FlCProdutos_E") IsNot DBNull.Value Then
                        .FlCProdutosE = oReader.Item("FlCProdutos_E")
                    Else : .FlCProdutosE = String.Empty : End If

                    If oReader.Item("FlCProdutos_I") IsNot DBNull.Value Then
                        ' Example: FlCProdutos_I stored as a value and FlCProdutos_E stored as
                        ' NULL end up as that value and String.Empty respectively.
                        .FlCProdutosI = oReader.Item("FlCProdutos_I")
                    Else : .FlCProdutosI = String.Empty : End If


                    ' The FlCSecoes group uses the same four-block pattern.
                    If oReader.Item("FlCSecoes_A") IsNot DBNull.Value Then
                        .FlCSecoesA = oReader.Item("FlCSecoes_A")
                    Else : .FlCSecoesA = String.Empty : End If

                    If oReader.Item("FlCSecoes_C") IsNot DBNull.Value Then
                        .FlCSecoesC = oReader.Item("FlCSecoes_C")
                    Else : .FlCSecoesC = String.Empty : End If

                    If oReader.Item("FlCSecoes_E") IsNot DBNull.Value Then
                        .FlCSecoesE = oReader.Item("FlCSecoes_E")
                    Else : .FlCSecoesE = String.Empty : End If

                    If oReader.Item("FlCSecoes_I") IsNot DBNull.Value Then
                        .FlCSecoesI = oReader.Item("FlCSecoes_I")
                    Else : .FlCSecoesI = String.Empty : End If


                    ' These four columns are loaded into the object like all the others. This
                    ' method does not consult them itself; its own permission check goes through
                    ' _acessoPermitido("Consultar").
                    If oReader.Item("FlCUsuarios_A") IsNot DBNull.Value Then
                        .FlCUsuariosA = oReader.Item("FlCUsuarios_A")
                    Else : .FlCUsuariosA = String.Empty : End If

                    If oReader.Item("FlCUsuarios_C") IsNot DBNull.Value Then
                        .FlCUsuariosC = oReader.Item("FlCUsuarios_C")
                    Else : .FlCUsuariosC = String.Empty : End If

                    If oReader.Item("FlCUsuarios_E") IsNot DBNull.Value Then
                        .FlCUsuariosE = oReader.Item("FlCUsuarios_E")
                    Else : .FlCUsuariosE = String.Empty : End If

                    If oReader.Item("FlCUsuarios_I") IsNot DBNull.Value Then
                        ' This is the last FlCUsuarios block. A NULL here leaves FlCUsuariosI as
                        ' String.Empty, whatever the other three columns hold.
                        .FlCUsuariosI = oReader.Item("FlCUsuarios_I")
                    Else : .FlCUsuariosI = String.Empty : End If


                    ' The FlCVeiculos group has the same four blocks and the same fallback.
                    If oReader.Item("FlCVeiculos_A") IsNot DBNull.Value Then
                        .FlCVeiculosA = oReader.Item("FlCVeiculos_A")
                    Else : .FlCVeiculosA = String.Empty : End If

                    If oReader.Item("FlCVeiculos_C") IsNot DBNull.Value Then
                        .FlCVeiculosC = oReader.Item("FlCVeiculos_C")
                    Else : .FlCVeiculosC = String.Empty : End If

                    If oReader.Item("FlCVeiculos_E") IsNot DBNull.Value Then
                        .FlCVeiculosE = oReader.Item("FlCVeiculos_E")
                    Else : .FlCVeiculosE = String.Empty : End If

                    If oReader.Item("FlCVeiculos_I") IsNot DBNull.Value Then
                        .FlCVeiculosI = oReader.Item("FlCVeiculos_I")
                    Else : .FlCVeiculosI = String.Empty : End If


                    ' FlEFaturamento_U is a lone _U column; no _A, _C, _E or _I blocks exist for
                    ' this stem.
                    If oReader.Item("FlEFaturamento_U") IsNot DBNull.Value Then
                        .FlEFaturamentoU = oReader.Item("FlEFaturamento_U")
                    Else : .FlEFaturamentoU = String.Empty : End If

                    ' The FlEFecDiario group starts right after a lone _U column and has the full
                    ' four-suffix layout.
                    If oReader.Item("FlEFecDiario_A") IsNot DBNull.Value Then
                        .FlEFecDiarioA = oReader.Item("FlEFecDiario_A")
                    Else : .FlEFecDiarioA = String.Empty : End If

                    If oReader.Item("FlEFecDiario_C") IsNot DBNull.Value Then
                        .FlEFecDiarioC = oReader.Item("FlEFecDiario_C")
                    Else : .FlEFecDiarioC = String.Empty : End If

                    If oReader.Item("FlEFecDiario_E") IsNot DBNull.Value Then
                        .FlEFecDiarioE = oReader.Item("FlEFecDiario_E")
                    Else : .FlEFecDiarioE = String.Empty : End If

                    If oReader.Item("FlEFecDiario_I") IsNot DBNull.Value Then
                        .FlEFecDiarioI = oReader.Item("FlEFecDiario_I")
                    Else : .FlEFecDiarioI = String.Empty : End If


                    ' This literal begins Flm with a lower-case m, unlike the FlM columns that
                    ' follow. As with the other odd spellings, the provider's name matching
                    ' decides whether it is found.
                    If oReader.Item("FlmCaixaConferencia_U") IsNot DBNull.Value Then
                        .FlmCaixaConferenciaU = oReader.Item("FlmCaixaConferencia_U")
                    Else : .FlmCaixaConferenciaU = String.Empty : End If

                    ' The FlMCobrancas group is the first of a long run of FlM stems, each mapped
                    ' with the same four blocks unless it is noted as standing alone.
                    If oReader.Item("FlMCobrancas_A") IsNot DBNull.Value Then
                        .FlMCobrancasA = oReader.Item("FlMCobrancas_A")
                    Else : .FlMCobrancasA = String.Empty : End If

                    If oReader.Item("FlMCobrancas_C") IsNot DBNull.Value Then
                        .FlMCobrancasC = oReader.Item("FlMCobrancas_C")
                    Else : .FlMCobrancasC = String.Empty : End If

                    If oReader.Item("FlMCobrancas_E") IsNot DBNull.Value Then
                        .FlMCobrancasE = oReader.Item("FlMCobrancas_E")
                    Else : .FlMCobrancasE = String.Empty : End If

                    If oReader.Item("FlMCobrancas_I") IsNot DBNull.Value Then
                        .FlMCobrancasI = oReader.Item("FlMCobrancas_I")
                    Else : .FlMCobrancasI = String.Empty : End If

                    ' The FlMColetaDeSangria group is a four-block group of its own. Its literals
                    ' do not overlap with the FlMConferenciaDeColetaDeSangria columns further
                    ' down, which are read by their own full names.
                    If oReader.Item("FlMColetaDeSangria_A") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaA = oReader.Item("FlMColetaDeSangria_A")
                    Else : .FlMColetaDeSangriaA = String.Empty : End If

                    If oReader.Item("FlMColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaC = oReader.Item("FlMColetaDeSangria_C")
                    Else : .FlMColetaDeSangriaC = String.Empty : End If

                    If oReader.Item("FlMColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaE = oReader.Item("FlMColetaDeSangria_E")
                    Else : .FlMColetaDeSangriaE = String.Empty : End If

                    If oReader.Item("FlMColetaDeSangria_I") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaI = oReader.Item("FlMColetaDeSangria_I")
                    Else : .FlMColetaDeSangriaI = String.Empty : End If

                    ' FlMConCor has the usual four columns. Example: a stored FlMConCor_A value
                    ' goes through unchanged, and a NULL gives String.Empty.
                    If oReader.Item("FlMConCor_A") IsNot DBNull.Value Then
                        .FlMConCorA = oReader.Item("FlMConCor_A")
                    Else : .FlMConCorA = String.Empty : End If

                    If oReader.Item("FlMConCor_C") IsNot DBNull.Value Then
                        .FlMConCorC = oReader.Item("FlMConCor_C")
                    Else : .FlMConCorC = String.Empty : End If

                    If oReader.Item("FlMConCor_E") IsNot DBNull.Value Then
                        .FlMConCorE = oReader.Item("FlMConCor_E")
                    Else : .FlMConCorE = String.Empty : End If

                    If oReader.Item("FlMConCor_I") IsNot DBNull.Value Then
                        .FlMConCorI = oReader.Item("FlMConCor_I")
                    Else : .FlMConCorI = String.Empty : End If

                    ' This stem contains ColetaDeSangria but is a separate group. Each of its four
                    ' literals is looked up by its full name, so it cannot be mistaken for the
                    ' FlMColetaDeSangria columns.
                    If oReader.Item("FlMConferenciaDeColetaDeSangria_A") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaA = oReader.Item("FlMConferenciaDeColetaDeSangria_A")
                    Else : .FlMConferenciaDeColetaDeSangriaA = String.Empty : End If

                    If oReader.Item("FlMConferenciaDeColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaC = oReader.Item("FlMConferenciaDeColetaDeSangria_C")
                    Else : .FlMConferenciaDeColetaDeSangriaC = String.Empty : End If

                    If oReader.Item("FlMConferenciaDeColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaE = oReader.Item("FlMConferenciaDeColetaDeSangria_E")
                    Else : .FlMConferenciaDeColetaDeSangriaE = String.Empty : End If

                    If oReader.Item("FlMConferenciaDeColetaDeSangria_I") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaI = oReader.Item("FlMConferenciaDeColetaDeSangria_I")
                    Else : .FlMConferenciaDeColetaDeSangriaI = String.Empty : End If

                    ' The FlMConPag group has four blocks and the same String.Empty fallback.
                    If oReader.Item("FlMConPag_A") IsNot DBNull.Value Then
                        .FlMConPagA = oReader.Item("FlMConPag_A")
                    Else : .FlMConPagA = String.Empty : End If

                    If oReader.Item("FlMConPag_C") IsNot DBNull.Value Then
                        .FlMConPagC = oReader.Item("FlMConPag_C")
                    Else : .FlMConPagC = String.Empty : End If

                    If oReader.Item("FlMConPag_E") IsNot DBNull.Value Then
                        .FlMConPagE = oReader.Item("FlMConPag_E")
                    Else : .FlMConPagE = String.Empty : End If

                    If oReader.Item("FlMConPag_I") IsNot DBNull.Value Then
                        .FlMConPagI = oReader.Item("FlMConPag_I")
                    Else : .FlMConPagI = String.Empty : End If

                    ' FlMContasAPagar follows the same shape. None of its values affects how the
                    ' next group is read.
                    If oReader.Item("FlMContasAPagar_A") IsNot DBNull.Value Then
                        .FlMContasAPagarA = oReader.Item("FlMContasAPagar_A")
                    Else : .FlMContasAPagarA = String.Empty : End If

                    If oReader.Item("FlMContasAPagar_C") IsNot DBNull.Value Then
                        .FlMContasAPagarC = oReader.Item("FlMContasAPagar_C")
                    Else : .FlMContasAPagarC = String.Empty : End If

                    If oReader.Item("FlMContasAPagar_E") IsNot DBNull.Value Then
                        .FlMContasAPagarE = oReader.Item("FlMContasAPagar_E")
                    Else : .FlMContasAPagarE = String.Empty : End If

                    If oReader.Item("FlMContasAPagar_I") IsNot DBNull.Value Then
                        .FlMContasAPagarI = oReader.Item("FlMContasAPagar_I")
                    Else : .FlMContasAPagarI = String.Empty : End If

                    ' FlMContasReceberLibJuros_I stands alone; there are no _A, _C or _E blocks
                    ' for this stem.
                    If oReader.Item("FlMContasReceberLibJuros_I") IsNot DBNull.Value Then
                        .FlMContasReceberLibJurosI = oReader.Item("FlMContasReceberLibJuros_I")
                    Else : .FlMContasReceberLibJurosI = String.Empty : End If

                    ' The FlMCupomFiscal group has the usual four blocks, each tested on its own
                    ' for DBNull.
                    If oReader.Item("FlMCupomFiscal_A") IsNot DBNull.Value Then
                        .FlMCupomFiscalA = oReader.Item("FlMCupomFiscal_A")
                    Else : .FlMCupomFiscalA = String.Empty : End If

                    If oReader.Item("FlMCupomFiscal_C") IsNot DBNull.Value Then
                        .FlMCupomFiscalC = oReader.Item("FlMCupomFiscal_C")
                    Else : .FlMCupomFiscalC = String.Empty : End If

                    If oReader.Item("FlMCupomFiscal_E") IsNot DBNull.Value Then
                        .FlMCupomFiscalE = oReader.Item("FlMCupomFiscal_E")
                    Else : .FlMCupomFiscalE = String.Empty : End If

                    If oReader.Item("FlMCupomFiscal_I") IsNot DBNull.Value Then
                        .FlMCupomFiscalI = oReader.Item("FlMCupomFiscal_I")
                    Else : .FlMCupomFiscalI = String.Empty : End If

                    ' The FlMDespesas group has four blocks.
                    If oReader.Item("FlMDespesas_A") IsNot DBNull.Value Then
                        .FlMDespesasA = oReader.Item("FlMDespesas_A")
                    Else : .FlMDespesasA = String.Empty : End If

                    If oReader.Item("FlMDespesas_C") IsNot DBNull.Value Then
                        .FlMDespesasC = oReader.Item("FlMDespesas_C")
                    Else : .FlMDespesasC = String.Empty : End If

                    If oReader.Item("FlMDespesas_E") IsNot DBNull.Value Then
                        .FlMDespesasE = oReader.Item("FlMDespesas_E")
                    Else : .FlMDespesasE = String.Empty : End If

                    If oReader.Item("FlMDespesas_I") IsNot DBNull.Value Then
                        .FlMDespesasI = oReader.Item("FlMDespesas_I")
                    Else : .FlMDespesasI = String.Empty : End If

                    ' The FlMEmprestimo group has four blocks. Example: NULL in FlMEmprestimo_E
                    ' gives String.Empty for FlMEmprestimoE alone.
                    If oReader.Item("FlMEmprestimo_A") IsNot DBNull.Value Then
                        .FlMEmprestimoA = oReader.Item("FlMEmprestimo_A")
                    Else : .FlMEmprestimoA = String.Empty : End If

                    If oReader.Item("FlMEmprestimo_C") IsNot DBNull.Value Then
                        .FlMEmprestimoC = oReader.Item("FlMEmprestimo_C")
                    Else : .FlMEmprestimoC = String.Empty : End If

                    If oReader.Item("FlMEmprestimo_E") IsNot DBNull.Value Then
                        .FlMEmprestimoE = oReader.Item("FlMEmprestimo_E")
                    Else : .FlMEmprestimoE = String.Empty : End If

                    If oReader.Item("FlMEmprestimo_I") IsNot DBNull.Value Then
                        .FlMEmprestimoI = oReader.Item("FlMEmprestimo_I")
                    Else : .FlMEmprestimoI = String.Empty : End If

                    ' The FlMFecCai group has four blocks.
                    If oReader.Item("FlMFecCai_A") IsNot DBNull.Value Then
                        .FlMFecCaiA = oReader.Item("FlMFecCai_A")
                    Else : .FlMFecCaiA = String.Empty : End If

                    If oReader.Item("FlMFecCai_C") IsNot DBNull.Value Then
                        .FlMFecCaiC = oReader.Item("FlMFecCai_C")
                    Else : .FlMFecCaiC = String.Empty : End If

                    If oReader.Item("FlMFecCai_E") IsNot DBNull.Value Then
                        .FlMFecCaiE = oReader.Item("FlMFecCai_E")
                    Else : .FlMFecCaiE = String.Empty : End If

                    If oReader.Item("FlMFecCai_I") IsNot DBNull.Value Then
                        .FlMFecCaiI = oReader.Item("FlMFecCai_I")
                    Else : .FlMFecCaiI = String.Empty : End If

                    ' The FlMInventarioDeEstoque group has four blocks and the same fallback as
                    ' its neighbours.
                    If oReader.Item("FlMInventarioDeEstoque_A") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueA = oReader.Item("FlMInventarioDeEstoque_A")
                    Else : .FlMInventarioDeEstoqueA = String.Empty : End If

                    If oReader.Item("FlMInventarioDeEstoque_C") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueC = oReader.Item("FlMInventarioDeEstoque_C")
                    Else : .FlMInventarioDeEstoqueC = String.Empty : End If

                    If oReader.Item("FlMInventarioDeEstoque_E") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueE = oReader.Item("FlMInventarioDeEstoque_E")
                    Else : .FlMInventarioDeEstoqueE = String.Empty : End If

                    If oReader.Item("FlMInventarioDeEstoque_I") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueI = oReader.Item("FlMInventarioDeEstoque_I")
                    Else : .FlMInventarioDeEstoqueI = String.Empty : End If

                    ' The FlMLanBan group has four blocks.
                    If oReader.Item("FlMLanBan_A") IsNot DBNull.Value Then
                        .FlMLanBanA = oReader.Item("FlMLanBan_A")
                    Else : .FlMLanBanA = String.Empty : End If

                    If oReader.Item("FlMLanBan_C") IsNot DBNull.Value Then
                        .FlMLanBanC = oReader.Item("FlMLanBan_C")
                    Else : .FlMLanBanC = String.Empty : End If

                    If oReader.Item("FlMLanBan_E") IsNot DBNull.Value Then
                        .FlMLanBanE = oReader.Item("FlMLanBan_E")
                    Else : .FlMLanBanE = String.Empty : End If

                    If oReader.Item("FlMLanBan_I") IsNot DBNull.Value Then
                        .FlMLanBanI = oReader.Item("FlMLanBan_I")
                    Else : .FlMLanBanI = String.Empty : End If

                    ' No suffix at all; the property has the same name as the column.
                    If oReader.Item("FlMLiberarChequeRestricao") IsNot DBNull.Value Then
                        ' The property name equals the column name exactly, since there is no
                        ' underscore to drop. A NULL gives String.Empty.
                        .FlMLiberarChequeRestricao = oReader.Item("FlMLiberarChequeRestricao")
                    Else : .FlMLiberarChequeRestricao = String.Empty : End If

                    ' The FlMNotaEntrada group has four blocks. It is separate from the
                    ' FlMNotaSaida group below, which has its own literals.
                    If oReader.Item("FlMNotaEntrada_A") IsNot DBNull.Value Then
                        .FlMNotaEntradaA = oReader.Item("FlMNotaEntrada_A")
                    Else : .FlMNotaEntradaA = String.Empty : End If

                    If oReader.Item("FlMNotaEntrada_C") IsNot DBNull.Value Then
                        .FlMNotaEntradaC = oReader.Item("FlMNotaEntrada_C")
                    Else : .FlMNotaEntradaC = String.Empty : End If

                    If oReader.Item("FlMNotaEntrada_E") IsNot DBNull.Value Then
                        .FlMNotaEntradaE = oReader.Item("FlMNotaEntrada_E")
                    Else : .FlMNotaEntradaE = String.Empty : End If

                    If oReader.Item("FlMNotaEntrada_I") IsNot DBNull.Value Then
                        .FlMNotaEntradaI = oReader.Item("FlMNotaEntrada_I")
                    Else : .FlMNotaEntradaI = String.Empty : End If

                    ' The FlMNotaSaida group has four blocks.
                    If oReader.Item("FlMNotaSaida_A") IsNot DBNull.Value Then
                        .FlMNotaSaidaA = oReader.Item("FlMNotaSaida_A")
                    Else : .FlMNotaSaidaA = String.Empty : End If

                    If oReader.Item("FlMNotaSaida_C") IsNot DBNull.Value Then
                        .FlMNotaSaidaC = oReader.Item("FlMNotaSaida_C")
                    Else : .FlMNotaSaidaC = String.Empty : End If

                    If oReader.Item("FlMNotaSaida_E") IsNot DBNull.Value Then
                        .FlMNotaSaidaE = oReader.Item("FlMNotaSaida_E")
                    Else : .FlMNotaSaidaE = String.Empty : End If

                    If oReader.Item("FlMNotaSaida_I") IsNot DBNull.Value Then
                        .FlMNotaSaidaI = oReader.Item("FlMNotaSaida_I")
                    Else : .FlMNotaSaidaI = String.Empty : End If


                    ' Here the property names join a short stem and its suffix, so FlMOS_A becomes
                    ' FlMOSA and FlMOS_E becomes FlMOSE. The stem-plus-suffix rule still holds.
                    If oReader.Item("FlMOS_A") IsNot DBNull.Value Then
                        .FlMOSA = oReader.Item("FlMOS_A")
                    Else : .FlMOSA = String.Empty : End If

                    If oReader.Item("FlMOS_C") IsNot DBNull.Value Then
                        .FlMOSC = oReader.Item("FlMOS_C")
                    Else : .FlMOSC = String.Empty : End If

                    If oReader.Item("FlMOS_E") IsNot DBNull.Value Then
                        .FlMOSE = oReader.Item("FlMOS_E")
                    Else : .FlMOSE = String.Empty : End If

                    If oReader.Item("FlMOS_I") IsNot DBNull.Value Then
                        .FlMOSI = oReader.Item("FlMOS_I")
                    Else : .FlMOSI = String.Empty : End If


                    ' FlMPagamentos_I stands alone; there are no other suffixes for this stem.
                    If oReader.Item("FlMPagamentos_I") IsNot DBNull.Value Then
                        .FlMPagamentosI = oReader.Item("FlMPagamentos_I")
                    Else : .FlMPagamentosI = String.Empty : End If


                    ' The fallback here is 0, not String.Empty as for the neighbouring Fl columns.
                    ' If the property type changes, this default has to change with it.
                    If oReader.Item("FlMPermitidoAfericoes") IsNot DBNull.Value Then
                        ' A stored value is converted at run time to the type
                        ' FlMPermitidoAfericoes is declared with. Both the stored values and the
                        ' fallback 0 have to fit that type.
                        .FlMPermitidoAfericoes = oReader.Item("FlMPermitidoAfericoes")
                    Else : .FlMPermitidoAfericoes = 0 : End If


                    ' FlMPosFin_I is another lone _I column with a String.Empty fallback.
                    If oReader.Item("FlMPosFin_I") IsNot DBNull.Value Then
                        .FlMPosFinI = oReader.Item("FlMPosFin_I")
                    Else : .FlMPosFinI = String.Empty : End If

                    ' The FlMTraEst group has four blocks and is the last of the suffixed FlM
                    ' groups before the report columns.
                    If oReader.Item("FlMTraEst_A") IsNot DBNull.Value Then
                        .FlMTraEstA = oReader.Item("FlMTraEst_A")
                    Else : .FlMTraEstA = String.Empty : End If

                    If oReader.Item("FlMTraEst_C") IsNot DBNull.Value Then
                        .FlMTraEstC = oReader.Item("FlMTraEst_C")
                    Else : .FlMTraEstC = String.Empty : End If

                    If oReader.Item("FlMTraEst_E") IsNot DBNull.Value Then
                        .FlMTraEstE = oReader.Item("FlMTraEst_E")
                    Else : .FlMTraEstE = String.Empty : End If

                    If oReader.Item("FlMTraEst_I") IsNot DBNull.Value Then
                        .FlMTraEstI = oReader.Item("FlMTraEst_I")
                    Else : .FlMTraEstI = String.Empty : End If

                    ' The report columns have no suffix. Each NULL becomes String.Empty.
                    If oReader.Item("FlPermitidoRelAbastecimentos") IsNot DBNull.Value Then
                        ' The report flags form a run of single columns, one per stem, each mapped
                        ' to a property of exactly the same name.
                        .FlPermitidoRelAbastecimentos = oReader.Item("FlPermitidoRelAbastecimentos")
                    Else : .FlPermitidoRelAbastecimentos = String.Empty : End If

                    If oReader.Item("FlPermitidoRelAfericoes") IsNot DBNull.Value Then
                        .FlPermitidoRelAfericoes = oReader.Item("FlPermitidoRelAfericoes")
                    Else : .FlPermitidoRelAfericoes = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCaixaGeral") IsNot DBNull.Value Then
                        .FlPermitidoRelCaixaGeral = oReader.Item("FlPermitidoRelCaixaGeral")
                    Else : .FlPermitidoRelCaixaGeral = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCaixasVendasRecebimentos") IsNot DBNull.Value Then
                        ' Example: a stored FlPermitidoRelCaixasVendasRecebimentos value is
                        ' assigned as read, and a NULL gives String.Empty. No report flag depends
                        ' on another.
                        .FlPermitidoRelCaixasVendasRecebimentos = oReader.Item("FlPermitidoRelCaixasVendasRecebimentos")
                    Else : .FlPermitidoRelCaixasVendasRecebimentos = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCapitalDeGiro") IsNot DBNull.Value Then
                        .FlPermitidoRelCapitalDeGiro = oReader.Item("FlPermitidoRelCapitalDeGiro")
                    Else : .FlPermitidoRelCapitalDeGiro = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCheques") IsNot DBNull.Value Then
                        .FlPermitidoRelCheques = oReader.Item("FlPermitidoRelCheques")
                    Else : .FlPermitidoRelCheques = String.Empty : End If

                    If oReader.Item("FlPermitidoRelClientes") IsNot DBNull.Value Then
                        .FlPermitidoRelClientes = oReader.Item("FlPermitidoRelClientes")
                    Else : .FlPermitidoRelClientes = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCompras") IsNot DBNull.Value Then
                        .FlPermitidoRelCompras = oReader.Item("FlPermitidoRelCompras")
                    Else : .FlPermitidoRelCompras = String.Empty : End If

                    If oReader.Item("FlPermitidoRelConciliacaoDosTanques") IsNot DBNull.Value Then
                        .FlPermitidoRelConciliacaoDosTanques = oReader.Item("FlPermitidoRelConciliacaoDosTanques")
                    Else : .FlPermitidoRelConciliacaoDosTanques = String.Empty : End If

                    If oReader.Item("FlPermitidoRelContasAPagar") IsNot DBNull.Value Then
                        .FlPermitidoRelContasAPagar = oReader.Item("FlPermitidoRelContasAPagar")
                    Else : .FlPermitidoRelContasAPagar = String.Empty : End If

                    If oReader.Item("FlPermitidoRelContasAReceber") IsNot DBNull.Value Then
                        .FlPermitidoRelContasAReceber = oReader.Item("FlPermitidoRelContasAReceber")
                    Else : .FlPermitidoRelContasAReceber = String.Empty : End If

                    If oReader.Item("FlPermitidoRelControleDeentradas") IsNot DBNull.Value Then
                        ' The literal has a lower-case e in Deentradas. The provider must find a
                        ' column under this spelling, and the property name is written the same
                        ' way.
                        .FlPermitidoRelControleDeentradas = oReader.Item("FlPermitidoRelControleDeentradas")
                    Else : .FlPermitidoRelControleDeentradas = String.Empty : End If

                    If oReader.Item("FlPermitidoRelCuponsFiscais") IsNot DBNull.Value Then
                        .FlPermitidoRelCuponsFiscais = oReader.Item("FlPermitidoRelCuponsFiscais")
                    Else : .FlPermitidoRelCuponsFiscais = String.Empty : End If

                    If oReader.Item("FlPermitidoRelDespesas") IsNot DBNull.Value Then
                        .FlPermitidoRelDespesas = oReader.Item("FlPermitidoRelDespesas")
                    Else : .FlPermitidoRelDespesas = String.Empty : End If

                    If oReader.Item("FlPermitidoRelEstoque") IsNot DBNull.Value Then
                        .FlPermitidoRelEstoque = oReader.Item("FlPermitidoRelEstoque")
                    Else : .FlPermitidoRelEstoque = String.Empty : End If

                    If oReader.Item("FlPermitidoRelEstoqueDeCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelEstoqueDeCombustiveis = oReader.Item("FlPermitidoRelEstoqueDeCombustiveis")
                    Else : .FlPermitidoRelEstoqueDeCombustiveis = String.Empty : End If

                    If oReader.Item("FlPermitidoRelFaturamento") IsNot DBNull.Value Then
                        .FlPermitidoRelFaturamento = oReader.Item("FlPermitidoRelFaturamento")
                    Else : .FlPermitidoRelFaturamento = String.Empty : End If

                    If oReader.Item("FlPermitidoRelHistoricoPrecosCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelHistoricoPrecosCombustiveis = oReader.Item("FlPermitidoRelHistoricoPrecosCombustiveis")
                    Else : .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty : End If

                    If oReader.Item("FlPermitidoRelInadimplencia") IsNot DBNull.Value Then
                        .FlPermitidoRelInadimplencia = oReader.Item("FlPermitidoRelInadimplencia")
                    Else : .FlPermitidoRelInadimplencia = String.Empty : End If

                    If oReader.Item("FlPermitidoRelLMC") IsNot DBNull.Value Then
                        ' This is a report flag like its neighbours; a NULL gives String.Empty.
                        .FlPermitidoRelLMC = oReader.Item("FlPermitidoRelLMC")
                    Else : .FlPermitidoRelLMC = String.Empty : End If

                    If oReader.Item("FlPermitidoRelMovimentoDeCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelMovimentoDeCombustiveis = oReader.Item("FlPermitidoRelMovimentoDeCombustiveis")
                    Else : .FlPermitidoRelMovimentoDeCombustiveis = String.Empty : End If

                    If oReader.Item("FlPermitidoRelNotasDeEntrada") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeEntrada = oReader.Item("FlPermitidoRelNotasDeEntrada")
                    Else : .FlPermitidoRelNotasDeEntrada = String.Empty : End If

                    If oReader.Item("FlPermitidoRelNotasDeSaida") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeSaida = oReader.Item("FlPermitidoRelNotasDeSaida")
                    Else : .FlPermitidoRelNotasDeSaida = String.Empty : End If

                    If oReader.Item("FlPermitidoRelPagamentos") IsNot DBNull.Value Then
                        .FlPermitidoRelPagamentos = oReader.Item("FlPermitidoRelPagamentos")
                    Else : .FlPermitidoRelPagamentos = String.Empty : End If

                    If oReader.Item("FlPermitidoRelPrecoNegociado") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoNegociado = oReader.Item("FlPermitidoRelPrecoNegociado")
                    Else : .FlPermitidoRelPrecoNegociado = String.Empty : End If

                    If oReader.Item("FlPermitidoRelPrecos") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecos = oReader.Item("FlPermitidoRelPrecos")
                    Else : .FlPermitidoRelPrecos = String.Empty : End If

                    If oReader.Item("FlPermitidoRelPrecoVendaMargem") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoVendaMargem = oReader.Item("FlPermitidoRelPrecoVendaMargem")
                    Else : .FlPermitidoRelPrecoVendaMargem = String.Empty : End If

                    If oReader.Item("FlPermitidoRelRecebimentoVendas") IsNot DBNull.Value Then
                        .FlPermitidoRelRecebimentoVendas = oReader.Item("FlPermitidoRelRecebimentoVendas")
                    Else : .FlPermitidoRelRecebimentoVendas = String.Empty : End If

                    If oReader.Item("FlPermitidoRelSugestaoDeCompra") IsNot DBNull.Value Then
                        .FlPermitidoRelSugestaoDeCompra = oReader.Item("FlPermitidoRelSugestaoDeCompra")
                    Else : .FlPermitidoRelSugestaoDeCompra = String.Empty : End If

                    If oReader.Item("FlPermitidoRelVeiculos") IsNot DBNull.Value Then
                        .FlPermitidoRelVeiculos = oReader.Item("FlPermitidoRelVeiculos")
                    Else : .FlPermitidoRelVeiculos = String.Empty : End If

                    If oReader.Item("FlPermitidoRelVendas") IsNot DBNull.Value Then
                        ' This is the last report flag. After it every FlPermitidoRel property has
                        ' been assigned, either from the row or as String.Empty.
                        .FlPermitidoRelVendas = oReader.Item("FlPermitidoRelVendas")
                    Else : .FlPermitidoRelVendas = String.Empty : End If


                    If oReader.Item("FlRBalancete_I") IsNot DBNull.Value Then
                        ' FlRBalancete_I stands alone under its own prefix; a NULL gives
                        ' String.Empty.
                        .FlRBalanceteI = oReader.Item("FlRBalancete_I")
                    Else : .FlRBalanceteI = String.Empty : End If


                    ' In this group the action is written into the column name
                    ' (Ic_AlterarCaixaGeral, Ic_ConsultarCaixaGeral and so on) rather than given
                    ' as a suffix.
                    If oReader.Item("Ic_AlterarCaixaGeral") IsNot DBNull.Value Then
                        .IcAlterarCaixaGeral = oReader.Item("Ic_AlterarCaixaGeral")
                    Else : .IcAlterarCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_AlterarCartaFrete") IsNot DBNull.Value Then
                        .IcAlterarCartaFrete = oReader.Item("Ic_AlterarCartaFrete")
                    Else : .IcAlterarCartaFrete = String.Empty : End If

                    If oReader.Item("Ic_ConsultarCaixaGeral") IsNot DBNull.Value Then
                        .IcConsultarCaixaGeral = oReader.Item("Ic_ConsultarCaixaGeral")
                    Else : .IcConsultarCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_ConsultarCartaFrete") IsNot DBNull.Value Then
                        .IcConsultarCartaFrete = oReader.Item("Ic_ConsultarCartaFrete")
                    Else : .IcConsultarCartaFrete = String.Empty : End If

                    If oReader.Item("Ic_DefinirLimiteCredito") IsNot DBNull.Value Then
                        ' Ic_DefinirLimiteCredito is a single column without a suffix, mapped with
                        ' the usual String.Empty fallback.
                        .IcDefinirLimiteCredito = oReader.Item("Ic_DefinirLimiteCredito")
                    Else : .IcDefinirLimiteCredito = String.Empty : End If

                    If oReader.Item("Ic_ExcluirCaixaGeral") IsNot DBNull.Value Then
                        .IcExcluirCaixaGeral = oReader.Item("Ic_ExcluirCaixaGeral")
                    Else : .IcExcluirCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_ExcluirCartaFrete") IsNot DBNull.Value Then
                        .IcExcluirCartaFrete = oReader.Item("Ic_ExcluirCartaFrete")
                    Else : .IcExcluirCartaFrete = String.Empty : End If

                    If oReader.Item("Ic_IncluirCaixaGeral") IsNot DBNull.Value Then
                        .IcIncluirCaixaGeral = oReader.Item("Ic_IncluirCaixaGeral")
                    Else : .IcIncluirCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_IncluirCartaFrete") IsNot DBNull.Value Then
                        .IcIncluirCartaFrete = oReader.Item("Ic_IncluirCartaFrete")
                    Else : .IcIncluirCartaFrete = String.Empty : End If

                    ' NULL becomes False here, while the surrounding Ic_ columns fall back to
                    ' String.Empty.
                    If oReader.Item("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then
                        ' A stored value still goes through the late-bound assignment like the
                        ' other Ic_ columns. Only the NULL case differs, setting the Boolean
                        ' False.
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = oReader.Item("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom")
                    Else : .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False : End If

                    If oReader.Item("Ic_PermitidoConciliarBanco") IsNot DBNull.Value Then
                        .IcPermitidoConciliarBanco = oReader.Item("Ic_PermitidoConciliarBanco")
                    Else : .IcPermitidoConciliarBanco = String.Empty : End If

                    If oReader.Item("Ic_PermitidoConciliarCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitidoConciliarCaixaGeral = oReader.Item("Ic_PermitidoConciliarCaixaGeral")
                    Else : .IcPermitidoConciliarCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_PermitidoCorrigirValorDasSangrias") IsNot DBNull.Value Then
                        ' Each of these Ic_Permitido columns is a separate block with the
                        ' String.Empty fallback, and none depends on another.
                        .IcPermitidoCorrigirValorDasSangrias = oReader.Item("Ic_PermitidoCorrigirValorDasSangrias")
                    Else : .IcPermitidoCorrigirValorDasSangrias = String.Empty : End If

                    If oReader.Item("Ic_PermitidoDesconciliarBanco") IsNot DBNull.Value Then
                        .IcPermitidoDesconciliarBanco = oReader.Item("Ic_PermitidoDesconciliarBanco")
                    Else : .IcPermitidoDesconciliarBanco = String.Empty : End If

                    If oReader.Item("Ic_PermitidoDesconciliarCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitidoDesconciliarCaixaGeral = oReader.Item("Ic_PermitidoDesconciliarCaixaGeral")
                    Else : .IcPermitidoDesconciliarCaixaGeral = String.Empty : End If

                    If oReader.Item("Ic_PermitidoVisualizarEstoqueNoInventario") IsNot DBNull.Value Then
                        .IcPermitidoVisualizarEstoqueNoInventario = oReader.Item("Ic_PermitidoVisualizarEstoqueNoInventario")
                    Else : .IcPermitidoVisualizarEstoqueNoInventario = String.Empty : End If

                    If oReader.Item("Ic_PermitirConciliarTanques") IsNot DBNull.Value Then
                        .IcPermitirConciliarTanques = oReader.Item("Ic_PermitirConciliarTanques")
                    Else : .IcPermitirConciliarTanques = String.Empty : End If

                    If oReader.Item("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") IsNot DBNull.Value Then
                        ' This is a single column with a String.Empty fallback. Its name carries
                        ' no suffix.
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = oReader.Item("Ic_PermitirLancarOutrosDebitosEOutrosCreditos")
                    Else : .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty : End If

                    If oReader.Item("Ic_PermitirTransferirEmbalagem") IsNot DBNull.Value Then
                        .IcPermitirTransferirEmbalagem = oReader.Item("Ic_PermitirTransferirEmbalagem")
                    Else : .IcPermitirTransferirEmbalagem = String.Empty : End If

                    ' NULL becomes 0 here, another fallback that differs from the neighbouring Ic_
                    ' columns.
                    If oReader.Item("Ic_PermitirVerAbastecimentoOutrosNoPDV") IsNot DBNull.Value Then
                        ' A stored value is converted to the property's declared type at run time,
                        ' and the NULL fallback is the number 0.
                        .IcPermitirVerAbastecimentoOutrosNoPDV = oReader.Item("Ic_PermitirVerAbastecimentoOutrosNoPDV")
                    Else : .IcPermitirVerAbastecimentoOutrosNoPDV = 0 : End If

                    ' NULL becomes False, as for the cupom option above.
                    If oReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' A stored value is converted at run time like the other columns. A NULL
                        ' gives the Boolean False, the same fallback as
                        ' Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom.
                        .IcSincronizado = oReader.Item("Ic_Sincronizado")
                    Else : .IcSincronizado = False : End If

                    If oReader.Item("Nm_Usuario") IsNot DBNull.Value Then
                        ' The property receives the stored name from the row, not the NmUsuario
                        ' argument. The method never compares the two.
                        .NmUsuario = oReader.Item("Nm_Usuario")
                    Else : .NmUsuario = String.Empty : End If


                    ' A NULL access level becomes 0.
                    If oReader.Item("No_NivelAcessoUsuario") IsNot DBNull.Value Then
                        ' A stored level is converted to the property's declared type at run time.
                        ' Code reading the object cannot tell a NULL level from a stored 0.
                        .NoNivelAcessoUsuario = oReader.Item("No_NivelAcessoUsuario")
                    Else : .NoNivelAcessoUsuario = 0 : End If


                    ' A NULL maximum discount reads as Decimal.Zero, not as "no limit". Both
                    ' discount rates follow this rule.
                    If oReader.Item("Tx_MaximoDescontoCF") IsNot DBNull.Value Then
                        ' Example: a stored rate of 5.5 is assigned as 5.5, and a NULL gives
                        ' Decimal.Zero. The conversion to the property's type happens at run time.
                        .TxMaximoDescontoCF = oReader.Item("Tx_MaximoDescontoCF")
                    Else : .TxMaximoDescontoCF = Decimal.Zero : End If

                    If oReader.Item("Tx_MaximoDescontoItemCF") IsNot DBNull.Value Then
                        ' This follows the same rule as Tx_MaximoDescontoCF, but the two rates are
                        ' read and defaulted separately, so one may be NULL while the other holds
                        ' a value.
                        .TxMaximoDescontoItemCF = oReader.Item("Tx_MaximoDescontoItemCF")
                    Else : .TxMaximoDescontoItemCF = Decimal.Zero : End If

                    ' Nm_Funcionario must come back in the same result set as the user columns. A
                    ' NULL becomes String.Empty.
                    If oReader.Item("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = oReader.Item("Nm_Funcionario")
                    Else : .NmFuncionario = String.Empty : End If

                    If oReader.Item("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") IsNot DBNull.Value Then
                        ' This is a single Ic_ column with a String.Empty fallback.
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = oReader.Item("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
                    Else : .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty : End If


                    ' This group is read in the order C, E, I, A. Because every read is by name,
                    ' the order has no effect.
                    If oReader.Item("FlMEntregador_C") IsNot DBNull.Value Then
                        ' The FlMEntregador group starts here. All four of its blocks sit after
                        ' the employee name, away from the other FlM groups.
                        .FlMEntregadorC = oReader.Item("FlMEntregador_C")
                    Else : .FlMEntregadorC = String.Empty : End If

                    If oReader.Item("FlMEntregador_E") IsNot DBNull.Value Then
                        .FlMEntregadorE = oReader.Item("FlMEntregador_E")
                    Else : .FlMEntregadorE = String.Empty : End If

                    If oReader.Item("FlMEntregador_I") IsNot DBNull.Value Then
                        .FlMEntregadorI = oReader.Item("FlMEntregador_I")
                    Else : .FlMEntregadorI = String.Empty : End If

                    If oReader.Item("FlMEntregador_A") IsNot DBNull.Value Then
                        ' The _A block of this group is read last. After it, all four
                        ' FlMEntregador properties are set.
                        .FlMEntregadorA = oReader.Item("FlMEntregador_A")
                    Else : .FlMEntregadorA = String.Empty : End If

                    If oReader.Item("Ic_AndamentoPedido") IsNot DBNull.Value Then
                        ' Ic_AndamentoPedido is a single column with a String.Empty fallback.
                        .IcAndamentoPedido = oReader.Item("Ic_AndamentoPedido")
                    Else : .IcAndamentoPedido = String.Empty : End If

                    If oReader.Item("Ic_ParametroFidelidade") IsNot DBNull.Value Then
                        ' Ic_ParametroFidelidade is a single column without a suffix. The Ic_
                        ' groups that follow keep the _I, _A, _C, _E order.
                        .IcParametroFidelidade = oReader.Item("Ic_ParametroFidelidade")
                    Else : .IcParametroFidelidade = String.Empty : End If

                    ' Also read out of the usual order (I, A, C, E), which again has no effect.
                    If oReader.Item("Ic_RegraPontuacao_I") IsNot DBNull.Value Then
                        .IcRegraPontuacaoI = oReader.Item("Ic_RegraPontuacao_I")
                    Else : .IcRegraPontuacaoI = String.Empty : End If

                    If oReader.Item("Ic_RegraPontuacao_A") IsNot DBNull.Value Then
                        .IcRegraPontuacaoA = oReader.Item("Ic_RegraPontuacao_A")
                    Else : .IcRegraPontuacaoA = String.Empty : End If

                    If oReader.Item("Ic_RegraPontuacao_C") IsNot DBNull.Value Then
                        .IcRegraPontuacaoC = oReader.Item("Ic_RegraPontuacao_C")
                    Else : .IcRegraPontuacaoC = String.Empty : End If

                    If oReader.Item("Ic_RegraPontuacao_E") IsNot DBNull.Value Then
                        .IcRegraPontuacaoE = oReader.Item("Ic_RegraPontuacao_E")
                    Else : .IcRegraPontuacaoE = String.Empty : End If

                    ' The Ic_ClienteFidelidade group uses the same I, A, C, E order and the same
                    ' String.Empty fallback.
                    If oReader.Item("Ic_ClienteFidelidade_I") IsNot DBNull.Value Then
                        .IcClienteFidelidadeI = oReader.Item("Ic_ClienteFidelidade_I")
                    Else : .IcClienteFidelidadeI = String.Empty : End If

                    If oReader.Item("Ic_ClienteFidelidade_A") IsNot DBNull.Value Then
                        .IcClienteFidelidadeA = oReader.Item("Ic_ClienteFidelidade_A")
                    Else : .IcClienteFidelidadeA = String.Empty : End If

                    If oReader.Item("Ic_ClienteFidelidade_C") IsNot DBNull.Value Then
                        .IcClienteFidelidadeC = oReader.Item("Ic_ClienteFidelidade_C")
                    Else : .IcClienteFidelidadeC = String.Empty : End If

                    If oReader.Item("Ic_ClienteFidelidade_E") IsNot DBNull.Value Then
                        .IcClienteFidelidadeE = oReader.Item("Ic_ClienteFidelidade_E")
                    Else : .IcClienteFidelidadeE = String.Empty : End If

                    ' The Ic_EtiquetaRFID group has the same I, A, C, E order. Example: NULL in
                    ' Ic_EtiquetaRFID_A alone leaves only IcEtiquetaRFIDA empty.
                    If oReader.Item("Ic_EtiquetaRFID_I") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDI = oReader.Item("Ic_EtiquetaRFID_I")
                    Else : .IcEtiquetaRFIDI = String.Empty : End If

                    If oReader.Item("Ic_EtiquetaRFID_A") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDA = oReader.Item("Ic_EtiquetaRFID_A")
                    Else : .IcEtiquetaRFIDA = String.Empty : End If

                    If oReader.Item("Ic_EtiquetaRFID_C") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDC = oReader.Item("Ic_EtiquetaRFID_C")
                    Else : .IcEtiquetaRFIDC = String.Empty : End If

                    If oReader.Item("Ic_EtiquetaRFID_E") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDE = oReader.Item("Ic_EtiquetaRFID_E")
                    Else : .IcEtiquetaRFIDE = String.Empty : End If

                    ' The Ic_PontosFidelidade group has four blocks in the I, A, C, E order.
                    If oReader.Item("Ic_PontosFidelidade_I") IsNot DBNull.Value Then
                        .IcPontosFidelidadeI = oReader.Item("Ic_PontosFidelidade_I")
                    Else : .IcPontosFidelidadeI = String.Empty : End If

                    If oReader.Item("Ic_PontosFidelidade_A") IsNot DBNull.Value Then
                        .IcPontosFidelidadeA = oReader.Item("Ic_PontosFidelidade_A")
                    Else : .IcPontosFidelidadeA = String.Empty : End If

                    If oReader.Item("Ic_PontosFidelidade_C") IsNot DBNull.Value Then
                        .IcPontosFidelidadeC = oReader.Item("Ic_PontosFidelidade_C")
                    Else : .IcPontosFidelidadeC = String.Empty : End If

                    If oReader.Item("Ic_PontosFidelidade_E") IsNot DBNull.Value Then
                        .IcPontosFidelidadeE = oReader.Item("Ic_PontosFidelidade_E")
                    Else : .IcPontosFidelidadeE = String.Empty : End If

                    ' The Ic_ResgateFidelidade group has four blocks in the same order.
                    If oReader.Item("Ic_ResgateFidelidade_I") IsNot DBNull.Value Then
                        .IcResgateFidelidadeI = oReader.Item("Ic_ResgateFidelidade_I")
                    Else : .IcResgateFidelidadeI = String.Empty : End If

                    If oReader.Item("Ic_ResgateFidelidade_A") IsNot DBNull.Value Then
                        .IcResgateFidelidadeA = oReader.Item("Ic_ResgateFidelidade_A")
                    Else : .IcResgateFidelidadeA = String.Empty : End If

                    If oReader.Item("Ic_ResgateFidelidade_C") IsNot DBNull.Value Then
                        .IcResgateFidelidadeC = oReader.Item("Ic_ResgateFidelidade_C")
                    Else : .IcResgateFidelidadeC = String.Empty : End If

                    If oReader.Item("Ic_ResgateFidelidade_E") IsNot DBNull.Value Then
                        .IcResgateFidelidadeE = oReader.Item("Ic_ResgateFidelidade_E")
                    Else : .IcResgateFidelidadeE = String.Empty : End If

                    ' The Ic_Brinde group has the last four blocks in the I, A, C, E order. The
                    ' groups after it go back to A, C, E, I.
                    If oReader.Item("Ic_Brinde_I") IsNot DBNull.Value Then
                        .IcBrindeI = oReader.Item("Ic_Brinde_I")
                    Else : .IcBrindeI = String.Empty : End If

                    If oReader.Item("Ic_Brinde_A") IsNot DBNull.Value Then
                        .IcBrindeA = oReader.Item("Ic_Brinde_A")
                    Else : .IcBrindeA = String.Empty : End If

                    If oReader.Item("Ic_Brinde_C") IsNot DBNull.Value Then
                        .IcBrindeC = oReader.Item("Ic_Brinde_C")
                    Else : .IcBrindeC = String.Empty : End If

                    If oReader.Item("Ic_Brinde_E") IsNot DBNull.Value Then
                        .IcBrindeE = oReader.Item("Ic_Brinde_E")
                    Else : .IcBrindeE = String.Empty : End If

                    ' Copied as text; nothing here reads or expands it.
                    If oReader.Item("Ds_VariavelDeAmbiente") IsNot DBNull.Value Then
                        ' A NULL gives String.Empty, so the property is never Nothing after this
                        ' block.
                        .DsVariavelDeAmbiente = oReader.Item("Ds_VariavelDeAmbiente")
                    Else : .DsVariavelDeAmbiente = String.Empty : End If

                    If oReader.Item("Ic_Abastecimento_C") IsNot DBNull.Value Then
                        ' Ic_Abastecimento has only this _C column in the mapping.
                        .IcAbastecimentoC = oReader.Item("Ic_Abastecimento_C")
                    Else : .IcAbastecimentoC = String.Empty : End If

                    If oReader.Item("Ic_Adquirente_A") IsNot DBNull.Value Then
                        .IcAdquirenteA = oReader.Item("Ic_Adquirente_A")
                    Else : .IcAdquirenteA = String.Empty : End If

                    If oReader.Item("Ic_Adquirente_C") IsNot DBNull.Value Then
                        .IcAdquirenteC = oReader.Item("Ic_Adquirente_C")
                    Else : .IcAdquirenteC = String.Empty : End If

                    If oReader.Item("Ic_Adquirente_E") IsNot DBNull.Value Then
                        .IcAdquirenteE = oReader.Item("Ic_Adquirente_E")
                    Else : .IcAdquirenteE = String.Empty : End If

                    If oReader.Item("Ic_Adquirente_I") IsNot DBNull.Value Then
                        .IcAdquirenteI = oReader.Item("Ic_Adquirente_I")
                    Else : .IcAdquirenteI = String.Empty : End If

                    If oReader.Item("Ic_ChequeTroco_A") IsNot DBNull.Value Then
                        ' The Ic_ChequeTroco group has four blocks. Example: a stored
                        ' Ic_ChequeTroco_E value goes through unchanged, and a NULL gives
                        ' String.Empty.
                        .IcChequeTrocoA = oReader.Item("Ic_ChequeTroco_A")
                    Else : .IcChequeTrocoA = String.Empty : End If

                    If oReader.Item("Ic_ChequeTroco_C") IsNot DBNull.Value Then
                        .IcChequeTrocoC = oReader.Item("Ic_ChequeTroco_C")
                    Else : .IcChequeTrocoC = String.Empty : End If

                    If oReader.Item("Ic_ChequeTroco_E") IsNot DBNull.Value Then
                        .IcChequeTrocoE = oReader.Item("Ic_ChequeTroco_E")
                    Else : .IcChequeTrocoE = String.Empty : End If

                    If oReader.Item("Ic_ChequeTroco_I") IsNot DBNull.Value Then
                        .IcChequeTrocoI = oReader.Item("Ic_ChequeTroco_I")
                    Else : .IcChequeTrocoI = String.Empty : End If

                    If oReader.Item("Ic_ConciliacaoCartao_A") IsNot DBNull.Value Then
                        ' Ic_ConciliacaoCartao has only _A and _C blocks, with no _E or _I columns
                        ' for this stem.
                        .IcConciliacaoCartaoA = oReader.Item("Ic_ConciliacaoCartao_A")
                    Else : .IcConciliacaoCartaoA = String.Empty : End If

                    If oReader.Item("Ic_ConciliacaoCartao_C") IsNot DBNull.Value Then
                        .IcConciliacaoCartaoC = oReader.Item("Ic_ConciliacaoCartao_C")
                    Else : .IcConciliacaoCartaoC = String.Empty : End If

                    If oReader.Item("Ic_Ctrc_A") IsNot DBNull.Value Then
                        ' The Ic_Ctrc group has four blocks.
                        .IcCtrcA = oReader.Item("Ic_Ctrc_A")
                    Else : .IcCtrcA = String.Empty : End If

                    If oReader.Item("Ic_Ctrc_C") IsNot DBNull.Value Then
                        .IcCtrcC = oReader.Item("Ic_Ctrc_C")
                    Else : .IcCtrcC = String.Empty : End If

                    If oReader.Item("Ic_Ctrc_E") IsNot DBNull.Value Then
                        .IcCtrcE = oReader.Item("Ic_Ctrc_E")
                    Else : .IcCtrcE = String.Empty : End If

                    If oReader.Item("Ic_Ctrc_I") IsNot DBNull.Value Then
                        .IcCtrcI = oReader.Item("Ic_Ctrc_I")
                    Else : .IcCtrcI = String.Empty : End If

                    If oReader.Item("Ic_Deposito_A") IsNot DBNull.Value Then
                        ' The Ic_Deposito group has four blocks.
                        .IcDepositoA = oReader.Item("Ic_Deposito_A")
                    Else : .IcDepositoA = String.Empty : End If

                    If oReader.Item("Ic_Deposito_C") IsNot DBNull.Value Then
                        .IcDepositoC = oReader.Item("Ic_Deposito_C")
                    Else : .IcDepositoC = String.Empty : End If

                    If oReader.Item("Ic_Deposito_E") IsNot DBNull.Value Then
                        .IcDepositoE = oReader.Item("Ic_Deposito_E")
                    Else : .IcDepositoE = String.Empty : End If

                    If oReader.Item("Ic_Deposito_I") IsNot DBNull.Value Then
                        .IcDepositoI = oReader.Item("Ic_Deposito_I")
                    Else : .IcDepositoI = String.Empty : End If

                    ' Some stems have only the _C column.
                    If oReader.Item("Ic_Estoque_C") IsNot DBNull.Value Then
                        .IcEstoqueC = oReader.Item("Ic_Estoque_C")
                    Else : .IcEstoqueC = String.Empty : End If

                    If oReader.Item("Ic_EventoFolhaPagamento_A") IsNot DBNull.Value Then
                        ' The Ic_EventoFolhaPagamento group has four blocks. It is separate from
                        ' the Ic_FolhaPagamento group below, which has its own literals.
                        .IcEventoFolhaPagamentoA = oReader.Item("Ic_EventoFolhaPagamento_A")
                    Else : .IcEventoFolhaPagamentoA = String.Empty : End If

                    If oReader.Item("Ic_EventoFolhaPagamento_C") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoC = oReader.Item("Ic_EventoFolhaPagamento_C")
                    Else : .IcEventoFolhaPagamentoC = String.Empty : End If

                    If oReader.Item("Ic_EventoFolhaPagamento_E") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoE = oReader.Item("Ic_EventoFolhaPagamento_E")
                    Else : .IcEventoFolhaPagamentoE = String.Empty : End If

                    If oReader.Item("Ic_EventoFolhaPagamento_I") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoI = oReader.Item("Ic_EventoFolhaPagamento_I")
                    Else : .IcEventoFolhaPagamentoI = String.Empty : End If

                    If oReader.Item("Ic_ExportacaoArquivoFiscal") IsNot DBNull.Value Then
                        ' Ic_ExportacaoArquivoFiscal is a single column without a suffix.
                        .IcExportacaoArquivoFiscal = oReader.Item("Ic_ExportacaoArquivoFiscal")
                    Else : .IcExportacaoArquivoFiscal = String.Empty : End If

                    If oReader.Item("Ic_FolhaPagamento_A") IsNot DBNull.Value Then
                        ' The Ic_FolhaPagamento group has four blocks.
                        .IcFolhaPagamentoA = oReader.Item("Ic_FolhaPagamento_A")
                    Else : .IcFolhaPagamentoA = String.Empty : End If

                    If oReader.Item("Ic_FolhaPagamento_C") IsNot DBNull.Value Then
                        .IcFolhaPagamentoC = oReader.Item("Ic_FolhaPagamento_C")
                    Else : .IcFolhaPagamentoC = String.Empty : End If

                    If oReader.Item("Ic_FolhaPagamento_E") IsNot DBNull.Value Then
                        .IcFolhaPagamentoE = oReader.Item("Ic_FolhaPagamento_E")
                    Else : .IcFolhaPagamentoE = String.Empty : End If

                    If oReader.Item("Ic_FolhaPagamento_I") IsNot DBNull.Value Then
                        .IcFolhaPagamentoI = oReader.Item("Ic_FolhaPagamento_I")
                    Else : .IcFolhaPagamentoI = String.Empty : End If

                    If oReader.Item("Ic_GradeComissao_A") IsNot DBNull.Value Then
                        ' Ic_GradeComissao has only _A and _C blocks.
                        .IcGradeComissaoA = oReader.Item("Ic_GradeComissao_A")
                    Else : .IcGradeComissaoA = String.Empty : End If

                    If oReader.Item("Ic_GradeComissao_C") IsNot DBNull.Value Then
                        .IcGradeComissaoC = oReader.Item("Ic_GradeComissao_C")
                    Else : .IcGradeComissaoC = String.Empty : End If

                    If oReader.Item("Ic_Haver_C") IsNot DBNull.Value Then
                        ' Ic_Haver_C, Ic_Inadimplencia_C and, further down, several other stems
                        ' appear only with _C.
                        .IcHaverC = oReader.Item("Ic_Haver_C")
                    Else : .IcHaverC = String.Empty : End If

                    If oReader.Item("Ic_Inadimplencia_C") IsNot DBNull.Value Then
                        .IcInadimplenciaC = oReader.Item("Ic_Inadimplencia_C")
                    Else : .IcInadimplenciaC = String.Empty : End If

                    If oReader.Item("Ic_InformacoesGerenciaisEResultado") IsNot DBNull.Value Then
                        ' Ic_InformacoesGerenciaisEResultado is a single column without a suffix;
                        ' a NULL gives String.Empty.
                        .IcInformacoesGerenciaisEResultado = oReader.Item("Ic_InformacoesGerenciaisEResultado")
                    Else : .IcInformacoesGerenciaisEResultado = String.Empty : End If

                    If oReader.Item("Ic_LancamentoPontoProgramaFidelidade_A") IsNot DBNull.Value Then
                        ' The Ic_LancamentoPontoProgramaFidelidade group has four blocks.
                        .IcLancamentoPontoProgramaFidelidadeA = oReader.Item("Ic_LancamentoPontoProgramaFidelidade_A")
                    Else : .IcLancamentoPontoProgramaFidelidadeA = String.Empty : End If

                    If oReader.Item("Ic_LancamentoPontoProgramaFidelidade_C") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeC = oReader.Item("Ic_LancamentoPontoProgramaFidelidade_C")
                    Else : .IcLancamentoPontoProgramaFidelidadeC = String.Empty : End If

                    If oReader.Item("Ic_LancamentoPontoProgramaFidelidade_E") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeE = oReader.Item("Ic_LancamentoPontoProgramaFidelidade_E")
                    Else : .IcLancamentoPontoProgramaFidelidadeE = String.Empty : End If

                    If oReader.Item("Ic_LancamentoPontoProgramaFidelidade_I") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeI = oReader.Item("Ic_LancamentoPontoProgramaFidelidade_I")
                    Else : .IcLancamentoPontoProgramaFidelidadeI = String.Empty : End If

                    If oReader.Item("Ic_MovimentoCombustivel_C") IsNot DBNull.Value Then
                        .IcMovimentoCombustivelC = oReader.Item("Ic_MovimentoCombustivel_C")
                    Else : .IcMovimentoCombustivelC = String.Empty : End If

                    If oReader.Item("Ic_NegociacaoPreco_A") IsNot DBNull.Value Then
                        ' The Ic_NegociacaoPreco group has four blocks. It is separate from the
                        ' lone Ic_Preco_C column below.
                        .IcNegociacaoPrecoA = oReader.Item("Ic_NegociacaoPreco_A")
                    Else : .IcNegociacaoPrecoA = String.Empty : End If

                    If oReader.Item("Ic_NegociacaoPreco_C") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoC = oReader.Item("Ic_NegociacaoPreco_C")
                    Else : .IcNegociacaoPrecoC = String.Empty : End If

                    If oReader.Item("Ic_NegociacaoPreco_E") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoE = oReader.Item("Ic_NegociacaoPreco_E")
                    Else : .IcNegociacaoPrecoE = String.Empty : End If

                    If oReader.Item("Ic_NegociacaoPreco_I") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoI = oReader.Item("Ic_NegociacaoPreco_I")
                    Else : .IcNegociacaoPrecoI = String.Empty : End If

                    If oReader.Item("Ic_Pagamento_C") IsNot DBNull.Value Then
                        ' Ic_Pagamento_C, Ic_Preco_C and Ic_Recebimento_C each stand alone with
                        ' only a _C column.
                        .IcPagamentoC = oReader.Item("Ic_Pagamento_C")
                    Else : .IcPagamentoC = String.Empty : End If

                    If oReader.Item("Ic_Preco_C") IsNot DBNull.Value Then
                        .IcPrecoC = oReader.Item("Ic_Preco_C")
                    Else : .IcPrecoC = String.Empty : End If

                    If oReader.Item("Ic_Recebimento_C") IsNot DBNull.Value Then
                        .IcRecebimentoC = oReader.Item("Ic_Recebimento_C")
                    Else : .IcRecebimentoC = String.Empty : End If

                    If oReader.Item("Ic_Receita_A") IsNot DBNull.Value Then
                        ' The Ic_Receita group has four blocks.
                        .IcReceitaA = oReader.Item("Ic_Receita_A")
                    Else : .IcReceitaA = String.Empty : End If

                    If oReader.Item("Ic_Receita_C") IsNot DBNull.Value Then
                        .IcReceitaC = oReader.Item("Ic_Receita_C")
                    Else : .IcReceitaC = String.Empty : End If

                    If oReader.Item("Ic_Receita_E") IsNot DBNull.Value Then
                        .IcReceitaE = oReader.Item("Ic_Receita_E")
                    Else : .IcReceitaE = String.Empty : End If

                    If oReader.Item("Ic_Receita_I") IsNot DBNull.Value Then
                        .IcReceitaI = oReader.Item("Ic_Receita_I")
                    Else : .IcReceitaI = String.Empty : End If

                    If oReader.Item("Ic_ResgateCheque_A") IsNot DBNull.Value Then
                        ' The Ic_ResgateCheque group has four blocks.
                        .IcResgateChequeA = oReader.Item("Ic_ResgateCheque_A")
                    Else : .IcResgateChequeA = String.Empty : End If

                    If oReader.Item("Ic_ResgateCheque_C") IsNot DBNull.Value Then
                        .IcResgateChequeC = oReader.Item("Ic_ResgateCheque_C")
                    Else : .IcResgateChequeC = String.Empty : End If

                    If oReader.Item("Ic_ResgateCheque_E") IsNot DBNull.Value Then
                        .IcResgateChequeE = oReader.Item("Ic_ResgateCheque_E")
                    Else : .IcResgateChequeE = String.Empty : End If

                    If oReader.Item("Ic_ResgateCheque_I") IsNot DBNull.Value Then
                        .IcResgateChequeI = oReader.Item("Ic_ResgateCheque_I")
                    Else : .IcResgateChequeI = String.Empty : End If

                    If oReader.Item("Ic_Resultado_C") IsNot DBNull.Value Then
                        ' Ic_Resultado has only this _C column.
                        .IcResultadoC = oReader.Item("Ic_Resultado_C")
                    Else : .IcResultadoC = String.Empty : End If

                    If oReader.Item("Ic_Saque_A") IsNot DBNull.Value Then
                        ' The Ic_Saque group has four blocks and is the last suffixed group in the
                        ' mapping.
                        .IcSaqueA = oReader.Item("Ic_Saque_A")
                    Else : .IcSaqueA = String.Empty : End If

                    If oReader.Item("Ic_Saque_C") IsNot DBNull.Value Then
                        .IcSaqueC = oReader.Item("Ic_Saque_C")
                    Else : .IcSaqueC = String.Empty : End If

                    If oReader.Item("Ic_Saque_E") IsNot DBNull.Value Then
                        .IcSaqueE = oReader.Item("Ic_Saque_E")
                    Else : .IcSaqueE = String.Empty : End If

                    If oReader.Item("Ic_Saque_I") IsNot DBNull.Value Then
                        .IcSaqueI = oReader.Item("Ic_Saque_I")
                    Else : .IcSaqueI = String.Empty : End If

                    ' A NULL day count becomes 0.
                    If oReader.Item("Qt_MaximoDiasPermitidoGerarNfeDeNfce") IsNot DBNull.Value Then
                        ' A stored count is converted to the property's declared type at run time.
                        ' A NULL count reads the same as a stored 0.
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = oReader.Item("Qt_MaximoDiasPermitidoGerarNfeDeNfce")
                    Else : .QtMaximoDiasPermitidoGerarNfeDeNfce = 0 : End If


                    ' These four columns also name the action in full rather than by suffix, like
                    ' the caixa geral group.
                    If oReader.Item("Ic_IncluirFechamentoCartao") IsNot DBNull.Value Then
                        ' Ic_IncluirFechamentoCartao is the first of four single columns whose
                        ' names carry the action. Each has its own String.Empty fallback.
                        .IcIncluirFechamentoCartao = oReader.Item("Ic_IncluirFechamentoCartao")
                    Else : .IcIncluirFechamentoCartao = String.Empty : End If
                    If oReader.Item("Ic_AlterarFechamentoCartao") IsNot DBNull.Value Then
                        .IcAlterarFechamentoCartao = oReader.Item("Ic_AlterarFechamentoCartao")
                    Else : .IcAlterarFechamentoCartao = String.Empty : End If
                    If oReader.Item("Ic_ConsultarFechamentoCartao") IsNot DBNull.Value Then
                        .IcConsultarFechamentoCartao = oReader.Item("Ic_ConsultarFechamentoCartao")
                    Else : .IcConsultarFechamentoCartao = String.Empty : End If
                    If oReader.Item("Ic_ExcluirFechamentoCartao") IsNot DBNull.Value Then
                        ' This is the last of the FechamentoCartao columns. After it all four
                        ' properties are set.
                        .IcExcluirFechamentoCartao = oReader.Item("Ic_ExcluirFechamentoCartao")
                    Else : .IcExcluirFechamentoCartao = String.Empty : End If

                    ' Ic_ExcluirItemDeNfce, Ic_CancelarNfce and Ic_InutilizarNfce are three
                    ' separate single columns, each with a String.Empty fallback.
                    If oReader.Item("Ic_ExcluirItemDeNfce") IsNot DBNull.Value Then
                        .IcExcluirItemDeNfce = oReader.Item("Ic_ExcluirItemDeNfce")
                    Else : .IcExcluirItemDeNfce = String.Empty : End If
                    If oReader.Item("Ic_CancelarNfce") IsNot DBNull.Value Then
                        .IcCancelarNfce = oReader.Item("Ic_CancelarNfce")
                    Else : .IcCancelarNfce = String.Empty : End If
                    If oReader.Item("Ic_InutilizarNfce") IsNot DBNull.Value Then
                        .IcInutilizarNfce = oReader.Item("Ic_InutilizarNfce")
                    Else : .IcInutilizarNfce = String.Empty : End If
                    If oReader.Item("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") IsNot DBNull.Value Then
                        ' This is a single column without a suffix; a NULL gives String.Empty.
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = oReader.Item("Ic_PermitidoInformarDataAberturaCaixaNoGerencial")
                    Else : .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty : End If
                    ' The checksum is loaded as stored and defaults to 0 on NULL. It is not
                    ' recomputed or checked here.
                    If oReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        ' This is the last column mapped. Once it is assigned, the With block ends
                        ' and the filled object becomes the method's result.
                        .NoCheckSum = oReader.Item("No_CheckSum")
                    Else : .NoCheckSum = 0 : End If
                End With
                ' The result is assigned only after every column has been mapped. An exception
                ' during mapping therefore leaves the result Nothing and reaches the caller, so no
                ' half-filled object is ever returned.
                oUsuarioBO = oNovoUsuarioBO

            End If

        Catch ex As Exception
            ' Every exception is passed on to the caller, including a denied permission and a
            ' failed conversion. The Finally block runs first.
            Throw ex
        Finally
            ' Runs on every path out of the Try: a row was found, no row was found, or an
            ' exception was thrown.
            BDados.FecharConexao()
            ' The reader is still Nothing when the method fails before the query returns, for
            ' example when the permission check throws, so Close is only called on a reader that
            ' was actually obtained.
            If IsNothing(oReader) = False Then oReader.Close()
        End Try

        ' Nothing when no row matched, so callers have to test for it before using the result.
        Return oUsuarioBO

    End Function

#End Region

End Class
