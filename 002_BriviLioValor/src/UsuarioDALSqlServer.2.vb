' Copies one UsuarioBO into a single parameterized insert and runs it on the connection the caller
' already holds. _incluir gets a prepared command from _consultarComandoIncluir, sets each named
' parameter from the matching property, then executes the command once. A property with a value is
' copied as it stands. An empty one is sent as DBNull, and for the three codes zero counts as
' empty. The parameter names are plain strings, so the list built by _consultarComandoIncluir and
' the assignments here must name the same set. Database errors leave as ExecuteSqlException, which
' carries the command text merged with the parameter values.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL

    ''' <summary>
    ''' Inclui os dados do novo Usuario na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados onde será feita a inclusão dos dados do novo Usuario.</param>
    ''' <param name="UsuarioBO">Usuario que será incluído na base de dados.</param>
    ''' <remarks>
    ''' Deve-se tomar um cuidado à inclusão de dados em mais de uma tabela, porque se não estiver dentro do
    ''' contexto de uma transação, pode ser que o sistema apresente inconsistências na falta de execução de apenas uma
    ''' linha do sql.
    '''
    ''' Não esqueça de fechar a conexão com o banco de dados, liberando recursos do sistema.
    ''' </remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) Implements IUsuarioDAL._incluir

        ' Fills the prepared insert command from UsuarioBO and runs it once, on the connection
        ' that BDados already holds. This method does not open, close or dispose that
        ' connection, and it starts no transaction, so whether the write commits on its own
        ' depends on the state the caller left the connection in. Neither argument is
        ' reassigned here, so passing them ByRef never changes the caller's variables.
        Dim comando = Me._consultarComandoIncluir(BDados.Conexao)

        ' preenche o objeto de comando com os parâmetros necessários
        With UsuarioBO

            ' Zero means "not set" for the three codes. For example, CdFuncionario = 15 sends
            ' 15, but CdFuncionario = 0 sends NULL, so a real code of 0 can never be stored
            ' through this path.
            If (.CdFuncionario <> 0) Then comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario Else comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull

            ' Same rule as the employee code: a person code of 0 is written as NULL, not as 0.
            If (.CdPessoaUsuaria <> 0) Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            ' The user code follows the same rule. A new user built with CdUsuario left at 0
            ' reaches the database with NULL in this column.
            If (.CdUsuario <> 0) Then comando.Parameters("@Cd_Usuario").Value = .CdUsuario Else comando.Parameters("@Cd_Usuario").Value = Convert.DBNull

            ' Only Nothing becomes NULL. An empty string is not Nothing, so it is sent and
            ' stored as an empty hash. This value is stored exactly as the object carries it;
            ' nothing is hashed or transformed here.
            If (.DsCriptoSenha IsNot Nothing) Then comando.Parameters("@Ds_CriptoSenha").Value = .DsCriptoSenha Else comando.Parameters("@Ds_CriptoSenha").Value = Convert.DBNull

            ' From here on, every reference-typed field follows one rule. If the field holds a
            ' value, that value goes to the parameter of the same name; if it is Nothing,
            ' DBNull is sent. DBNull is required rather than Nothing because SqlClient treats
            ' a parameter whose Value is Nothing as not supplied, and the statement fails.
            If (.FlDescontoAbastecimento IsNot Nothing) Then comando.Parameters("@Fl_DescontoAbastecimento").Value = .FlDescontoAbastecimento Else comando.Parameters("@Fl_DescontoAbastecimento").Value = Convert.DBNull

            ' The four lines for each group, with suffixes _A, _C, _E and _I, are independent.
            ' Any one of them can be NULL while the others hold values; nothing here makes
            ' them agree with one another.
            If (.FlCBancosA IsNot Nothing) Then comando.Parameters("@FlCBancos_A").Value = .FlCBancosA Else comando.Parameters("@FlCBancos_A").Value = Convert.DBNull

            ' Visual Basic ignores case in identifiers, so FlcBancosC and FlCBancosA can differ in
            ' casing with no effect on which property is read. The quoted parameter name is a
            ' plain string that the parameter collection looks up, so that string is the spelling
            ' that has to agree with the prepared command.
            If (.FlcBancosC IsNot Nothing) Then comando.Parameters("@FlcBancos_C").Value = .FlcBancosC Else comando.Parameters("@FlcBancos_C").Value = Convert.DBNull

            ' Suppose FlcBancosE holds a value and FlcBancosC is Nothing. The E value is sent, and
            ' the C parameter just filled keeps DBNull. Neither assignment reads the other.
            If (.FlcBancosE IsNot Nothing) Then comando.Parameters("@FlcBancos_E").Value = .FlcBancosE Else comando.Parameters("@FlcBancos_E").Value = Convert.DBNull

            ' The string indexer on Parameters throws IndexOutOfRangeException when no parameter
            ' has the given name. A name that does not match the prepared command therefore fails
            ' here, before the Try block, and reaches the caller without the ExecuteSqlException
            ' wrapping.
            If (.FlCBancosI IsNot Nothing) Then comando.Parameters("@FlCBancos_I").Value = .FlCBancosI Else comando.Parameters("@FlCBancos_I").Value = Convert.DBNull

            ' IsNot Nothing compiles only for a reference type or a Nullable, so FlCBicosA is one
            ' of those. A Nullable with no value compares as Nothing and takes the DBNull branch.
            ' A Nullable that holds a value is boxed as its plain value when stored in Value.
            If (.FlCBicosA IsNot Nothing) Then comando.Parameters("@FlCBicos_A").Value = .FlCBicosA Else comando.Parameters("@FlCBicos_A").Value = Convert.DBNull

            ' Both branches assign Value outright. If the prepared command is ever reused, no
            ' parameter keeps what an earlier fill put there.
            If (.FlCBicosC IsNot Nothing) Then comando.Parameters("@FlCBicos_C").Value = .FlCBicosC Else comando.Parameters("@FlCBicos_C").Value = Convert.DBNull

            ' No conversion happens in this assignment. The property's current value is handed to
            ' Value as an Object, and SqlClient turns it into the database type when the statement
            ' runs.
            If (.FlCBicosE IsNot Nothing) Then comando.Parameters("@FlCBicos_E").Value = .FlCBicosE Else comando.Parameters("@FlCBicos_E").Value = Convert.DBNull

            ' FlCBicosI closes the Bicos group. A caller that wants all four Bicos columns NULL
            ' has to leave all four properties empty, because each one is tested on its own.
            If (.FlCBicosI IsNot Nothing) Then comando.Parameters("@FlCBicos_I").Value = .FlCBicosI Else comando.Parameters("@FlCBicos_I").Value = Convert.DBNull

            ' Both the property and the parameter use the lower-case c spelling FlcCarCob. What
            ' binds the value is the parameter text being identical to the name in the prepared
            ' command.
            If (.FlcCarCobA IsNot Nothing) Then comando.Parameters("@FlcCarCob_A").Value = .FlcCarCobA Else comando.Parameters("@FlcCarCob_A").Value = Convert.DBNull

            ' Only Nothing, or a Nullable with no value, takes the DBNull branch. A value that is
            ' present but means "no", such as False inside a Nullable or an empty string, is sent
            ' as it stands.
            If (.FlcCarCobC IsNot Nothing) Then comando.Parameters("@FlcCarCob_C").Value = .FlcCarCobC Else comando.Parameters("@FlcCarCob_C").Value = Convert.DBNull

            ' The property is read twice when it has a value, once for the test and once for the
            ' copy, and once when it is empty. A getter that computes its result runs again for
            ' the copy.
            If (.FlcCarCobE IsNot Nothing) Then comando.Parameters("@FlcCarCob_E").Value = .FlcCarCobE Else comando.Parameters("@FlcCarCob_E").Value = Convert.DBNull

            ' The With block evaluates UsuarioBO once at its start, so every member access inside
            ' it goes to that same object. A Nothing UsuarioBO throws NullReferenceException at
            ' the first member read, the employee code, before any parameter is set.
            If (.FlcCarCobI IsNot Nothing) Then comando.Parameters("@FlcCarCob_I").Value = .FlcCarCobI Else comando.Parameters("@FlcCarCob_I").Value = Convert.DBNull

            ' In the Fl groups, the parameter name is the property name with an underscore before
            ' the final suffix letter. For example, FlCCartaoA becomes @FlCCartao_A.
            If (.FlCCartaoA IsNot Nothing) Then comando.Parameters("@FlCCartao_A").Value = .FlCCartaoA Else comando.Parameters("@FlCCartao_A").Value = Convert.DBNull

            ' Following that pattern, FlCCartaoC maps to @FlCCartao_C. A new suffix letter would
            ' need a property on UsuarioBO, a parameter in the prepared command and an assignment
            ' here.
            If (.FlCCartaoC IsNot Nothing) Then comando.Parameters("@FlCCartao_C").Value = .FlCCartaoC Else comando.Parameters("@FlCCartao_C").Value = Convert.DBNull

            ' Worked case for the group: FlCCartaoA and FlCCartaoE set, FlCCartaoC and FlCCartaoI
            ' empty. That gives two values and two NULLs in the same row.
            If (.FlCCartaoE IsNot Nothing) Then comando.Parameters("@FlCCartao_E").Value = .FlCCartaoE Else comando.Parameters("@FlCCartao_E").Value = Convert.DBNull

            ' This method does not check that a group has at least one value. A user object with
            ' every flag empty still produces a row whose flag columns are all NULL, and the
            ' insert goes through if the table accepts NULL in those columns.
            If (.FlCCartaoI IsNot Nothing) Then comando.Parameters("@FlCCartao_I").Value = .FlCCartaoI Else comando.Parameters("@FlCCartao_I").Value = Convert.DBNull

            ' The Cliente group has the four suffixed flags that follow and, separately, the
            ' single _I client flags after them. The two sets are assigned independently.
            If (.FlCClienteA IsNot Nothing) Then comando.Parameters("@FlCCliente_A").Value = .FlCClienteA Else comando.Parameters("@FlCCliente_A").Value = Convert.DBNull

            ' Values pass straight from the object. Whatever the business layer put in FlCClienteC
            ' is what gets stored, because no rule between flags is enforced in this method.
            If (.FlCClienteC IsNot Nothing) Then comando.Parameters("@FlCCliente_C").Value = .FlCClienteC Else comando.Parameters("@FlCCliente_C").Value = Convert.DBNull

            ' FlCClienteE is set regardless of FlCClienteC. A row with E present and C NULL is
            ' accepted here as readily as any other combination.
            If (.FlCClienteE IsNot Nothing) Then comando.Parameters("@FlCCliente_E").Value = .FlCClienteE Else comando.Parameters("@FlCCliente_E").Value = Convert.DBNull

            ' After this assignment, all four Cliente parameters hold either a value or DBNull.
            ' That is the state ExecuteNonQuery needs for each of them.
            If (.FlCClienteI IsNot Nothing) Then comando.Parameters("@FlCCliente_I").Value = .FlCClienteI Else comando.Parameters("@FlCCliente_I").Value = Convert.DBNull

            ' These client flags come only in the _I form. Unlike the four-suffix groups
            ' above, each has just one parameter.
            If (.FlcClienteCobBloqI IsNot Nothing) Then comando.Parameters("@FlcClienteCobBloq_I").Value = .FlcClienteCobBloqI Else comando.Parameters("@FlcClienteCobBloq_I").Value = Convert.DBNull

            ' The lower-case c spelling is in the parameter string too. That string is the only
            ' link to the prepared command, so a casing change in the property alone has no effect
            ' on binding.
            If (.FlcClienteComI IsNot Nothing) Then comando.Parameters("@FlcClienteCom_I").Value = .FlcClienteComI Else comando.Parameters("@FlcClienteCom_I").Value = Convert.DBNull

            ' This is a single _I flag, so leaving it Nothing sends NULL for this one column and
            ' touches no other parameter.
            If (.FlCClienteCredI IsNot Nothing) Then comando.Parameters("@FlCClienteCred_I").Value = .FlCClienteCredI Else comando.Parameters("@FlCClienteCred_I").Value = Convert.DBNull

            ' FlCClienteLibCreditoI is independent of FlCClienteCredI, which was just set. Either
            ' can be NULL while the other holds a value.
            If (.FlCClienteLibCreditoI IsNot Nothing) Then comando.Parameters("@FlCClienteLibCredito_I").Value = .FlCClienteLibCreditoI Else comando.Parameters("@FlCClienteLibCredito_I").Value = Convert.DBNull

            ' Long names like this one must be typed identically in the prepared command. The
            ' indexer looks up the whole string, so a truncated or misspelled name there throws
            ' here.
            If (.FlCClienteLibVendaCupomAssinadoI IsNot Nothing) Then comando.Parameters("@FlCClienteLibVendaCupomAssinado_I").Value = .FlCClienteLibVendaCupomAssinadoI Else comando.Parameters("@FlCClienteLibVendaCupomAssinado_I").Value = Convert.DBNull

            ' The ConBan group is written the same way as the others: the property name, an
            ' underscore, then the suffix letter.
            If (.FlCConBanA IsNot Nothing) Then comando.Parameters("@FlCConBan_A").Value = .FlCConBanA Else comando.Parameters("@FlCConBan_A").Value = Convert.DBNull

            ' If FlCConBanC holds a value, it goes to @FlCConBan_C unchanged. If it holds none,
            ' only that parameter gets DBNull, and the other three ConBan assignments are
            ' unaffected.
            If (.FlCConBanC IsNot Nothing) Then comando.Parameters("@FlCConBan_C").Value = .FlCConBanC Else comando.Parameters("@FlCConBan_C").Value = Convert.DBNull

            If (.FlCConBanE IsNot Nothing) Then comando.Parameters("@FlCConBan_E").Value = .FlCConBanE Else comando.Parameters("@FlCConBan_E").Value = Convert.DBNull

            ' FlCConBanI is the last ConBan parameter. Its value does not depend on FlCConBanA,
            ' FlCConBanC or FlCConBanE.
            If (.FlCConBanI IsNot Nothing) Then comando.Parameters("@FlCConBan_I").Value = .FlCConBanI Else comando.Parameters("@FlCConBan_I").Value = Convert.DBNull

            ' This flag exists only with the _U suffix, and its parameter name carries the
            ' same suffix.
            If (.FlcCondEspecialPrecoU IsNot Nothing) Then comando.Parameters("@FlcCondEspecialPreco_U").Value = .FlcCondEspecialPrecoU Else comando.Parameters("@FlcCondEspecialPreco_U").Value = Convert.DBNull

            ' The Fornecedor group starts here and uses the same underscore-before-suffix naming,
            ' so @FlCFornecedor_A receives FlCFornecedorA.
            If (.FlCFornecedorA IsNot Nothing) Then comando.Parameters("@FlCFornecedor_A").Value = .FlCFornecedorA Else comando.Parameters("@FlCFornecedor_A").Value = Convert.DBNull

            ' Example: an empty FlCFornecedorC gives @FlCFornecedor_C = DBNull, which SqlClient
            ' sends to the server as SQL NULL for that column.
            If (.FlCFornecedorC IsNot Nothing) Then comando.Parameters("@FlCFornecedor_C").Value = .FlCFornecedorC Else comando.Parameters("@FlCFornecedor_C").Value = Convert.DBNull

            ' Convert.DBNull is the same object as DBNull.Value, so either could be written here
            ' with the same result.
            If (.FlCFornecedorE IsNot Nothing) Then comando.Parameters("@FlCFornecedor_E").Value = .FlCFornecedorE Else comando.Parameters("@FlCFornecedor_E").Value = Convert.DBNull

            ' This closes the Fornecedor group. Nothing compares it with the A, C or E values just
            ' written.
            If (.FlCFornecedorI IsNot Nothing) Then comando.Parameters("@FlCFornecedor_I").Value = .FlCFornecedorI Else comando.Parameters("@FlCFornecedor_I").Value = Convert.DBNull

            ' The Funcionario flags are separate from CdFuncionario, which is set at the start. A
            ' user row can carry an employee code and have every Funcionario flag NULL, or the
            ' reverse.
            If (.FlCFuncionarioA IsNot Nothing) Then comando.Parameters("@FlCFuncionario_A").Value = .FlCFuncionarioA Else comando.Parameters("@FlCFuncionario_A").Value = Convert.DBNull

            ' A missing FlCFuncionarioC value is sent as NULL, not as a false or zero flag. The
            ' method never puts a default of its own in place of an empty property.
            If (.FlCFuncionarioC IsNot Nothing) Then comando.Parameters("@FlCFuncionario_C").Value = .FlCFuncionarioC Else comando.Parameters("@FlCFuncionario_C").Value = Convert.DBNull

            If (.FlCFuncionarioE IsNot Nothing) Then comando.Parameters("@FlCFuncionario_E").Value = .FlCFuncionarioE Else comando.Parameters("@FlCFuncionario_E").Value = Convert.DBNull

            If (.FlCFuncionarioI IsNot Nothing) Then comando.Parameters("@FlCFuncionario_I").Value = .FlCFuncionarioI Else comando.Parameters("@FlCFuncionario_I").Value = Convert.DBNull

            ' This single _I flag has no A, C or E companion parameter. It is written even when
            ' every Cliente flag is empty.
            If (.FlCLiberarLimiteCreditoAcimaValorPadraoI IsNot Nothing) Then comando.Parameters("@FlCLiberarLimiteCreditoAcimaValorPadrao_I").Value = .FlCLiberarLimiteCreditoAcimaValorPadraoI Else comando.Parameters("@FlCLiberarLimiteCreditoAcimaValorPadrao_I").Value = Convert.DBNull

            ' In the PonVen group, the suffix letter at the end of each property matches the
            ' letter after the underscore in its parameter name.
            If (.FlCPonVenA IsNot Nothing) Then comando.Parameters("@FlCPonVen_A").Value = .FlCPonVenA Else comando.Parameters("@FlCPonVen_A").Value = Convert.DBNull

            ' Worked case: if FlCPonVenC holds a value, that value is sent to @FlCPonVen_C; if it
            ' is absent, DBNull is sent. The branch has no third outcome.
            If (.FlCPonVenC IsNot Nothing) Then comando.Parameters("@FlCPonVen_C").Value = .FlCPonVenC Else comando.Parameters("@FlCPonVen_C").Value = Convert.DBNull

            If (.FlCPonVenE IsNot Nothing) Then comando.Parameters("@FlCPonVen_E").Value = .FlCPonVenE Else comando.Parameters("@FlCPonVen_E").Value = Convert.DBNull

            If (.FlCPonVenI IsNot Nothing) Then comando.Parameters("@FlCPonVen_I").Value = .FlCPonVenI Else comando.Parameters("@FlCPonVen_I").Value = Convert.DBNull

            ' For the Produtos group, the prepared command must already contain all four names.
            ' Otherwise the first missing one throws IndexOutOfRangeException from the indexer
            ' here.
            If (.FlCProdutosA IsNot Nothing) Then comando.Parameters("@FlCProdutos_A").Value = .FlCProdutosA Else comando.Parameters("@FlCProdutos_A").Value = Convert.DBNull

            ' Each value is read from the object at the moment its line runs. Nothing is gathered
            ' earlier in the method, so these reads see the object as it stands during the fill.
            If (.FlCProdutosC IsNot Nothing) Then comando.Parameters("@FlCProdutos_C").Value = .FlCProdutosC Else comando.Parameters("@FlCProdutos_C").Value = Convert.DBNull

            If (.FlCProdutosE IsNot Nothing) Then comando.Parameters("@FlCProdutos_E").Value = .FlCProdutosE Else comando.Parameters("@FlCProdutos_E").Value = Convert.DBNull

            If (.FlCProdutosI IsNot Nothing) Then comando.Parameters("@FlCProdutos_I").Value = .FlCProdutosI Else comando.Parameters("@FlCProdutos_I").Value = Convert.DBNull

            ' Each of the four Secoes properties is tested separately. A caller can fill any
            ' subset of them.
            If (.FlCSecoesA IsNot Nothing) Then comando.Parameters("@FlCSecoes_A").Value = .FlCSecoesA Else comando.Parameters("@FlCSecoes_A").Value = Convert.DBNull

            If (.FlCSecoesC IsNot Nothing) Then comando.Parameters("@FlCSecoes_C").Value = .FlCSecoesC Else comando.Parameters("@FlCSecoes_C").Value = Convert.DBNull

            If (.FlCSecoesE IsNot Nothing) Then comando.Parameters("@FlCSecoes_E").Value = .FlCSecoesE Else comando.Parameters("@FlCSecoes_E").Value = Convert.DBNull

            ' This is the last Secoes parameter. Of the group's four, only those whose property is
            ' empty end up NULL.
            If (.FlCSecoesI IsNot Nothing) Then comando.Parameters("@FlCSecoes_I").Value = .FlCSecoesI Else comando.Parameters("@FlCSecoes_I").Value = Convert.DBNull

            ' The FlCUsuarios flags are copied from this one UsuarioBO. No other user's data is
            ' read to fill them.
            If (.FlCUsuariosA IsNot Nothing) Then comando.Parameters("@FlCUsuarios_A").Value = .FlCUsuariosA Else comando.Parameters("@FlCUsuarios_A").Value = Convert.DBNull

            If (.FlCUsuariosC IsNot Nothing) Then comando.Parameters("@FlCUsuarios_C").Value = .FlCUsuariosC Else comando.Parameters("@FlCUsuarios_C").Value = Convert.DBNull

            If (.FlCUsuariosE IsNot Nothing) Then comando.Parameters("@FlCUsuarios_E").Value = .FlCUsuariosE Else comando.Parameters("@FlCUsuarios_E").Value = Convert.DBNull

            If (.FlCUsuariosI IsNot Nothing) Then comando.Parameters("@FlCUsuarios_I").Value = .FlCUsuariosI Else comando.Parameters("@FlCUsuarios_I").Value = Convert.DBNull

            ' A caller building a user from scratch who never sets the Veiculos properties sends
            ' four NULLs for this group.
            If (.FlCVeiculosA IsNot Nothing) Then comando.Parameters("@FlCVeiculos_A").Value = .FlCVeiculosA Else comando.Parameters("@FlCVeiculos_A").Value = Convert.DBNull

            If (.FlCVeiculosC IsNot Nothing) Then comando.Parameters("@FlCVeiculos_C").Value = .FlCVeiculosC Else comando.Parameters("@FlCVeiculos_C").Value = Convert.DBNull

            If (.FlCVeiculosE IsNot Nothing) Then comando.Parameters("@FlCVeiculos_E").Value = .FlCVeiculosE Else comando.Parameters("@FlCVeiculos_E").Value = Convert.DBNull

            ' This finishes the FlC-prefixed four-suffix groups. The flag after it uses the _U
            ' suffix instead.
            If (.FlCVeiculosI IsNot Nothing) Then comando.Parameters("@FlCVeiculos_I").Value = .FlCVeiculosI Else comando.Parameters("@FlCVeiculos_I").Value = Convert.DBNull

            ' This billing flag is also sent under the _U suffix only.
            If (.FlEFaturamentoU IsNot Nothing) Then comando.Parameters("@FlEFaturamento_U").Value = .FlEFaturamentoU Else comando.Parameters("@FlEFaturamento_U").Value = Convert.DBNull

            ' The FecDiario group uses the FlE prefix but the same four suffixes and the same rule
            ' of turning Nothing into NULL.
            If (.FlEFecDiarioA IsNot Nothing) Then comando.Parameters("@FlEFecDiario_A").Value = .FlEFecDiarioA Else comando.Parameters("@FlEFecDiario_A").Value = Convert.DBNull

            If (.FlEFecDiarioC IsNot Nothing) Then comando.Parameters("@FlEFecDiario_C").Value = .FlEFecDiarioC Else comando.Parameters("@FlEFecDiario_C").Value = Convert.DBNull

            If (.FlEFecDiarioE IsNot Nothing) Then comando.Parameters("@FlEFecDiario_E").Value = .FlEFecDiarioE Else comando.Parameters("@FlEFecDiario_E").Value = Convert.DBNull

            ' After this line, each FecDiario parameter has been assigned once in this method.
            If (.FlEFecDiarioI IsNot Nothing) Then comando.Parameters("@FlEFecDiario_I").Value = .FlEFecDiarioI Else comando.Parameters("@FlEFecDiario_I").Value = Convert.DBNull

            ' The property name starts with "Flm" in lower case, and the parameter is spelled
            ' the same way. The two spellings must be kept matched by hand if either is
            ' renamed.
            If (.FlmCaixaConferenciaU IsNot Nothing) Then comando.Parameters("@FlmCaixaConferencia_U").Value = .FlmCaixaConferenciaU Else comando.Parameters("@FlmCaixaConferencia_U").Value = Convert.DBNull

            ' The FlM-prefixed groups start here. The prefix changes only the names, not how
            ' values are copied.
            If (.FlMCobrancasA IsNot Nothing) Then comando.Parameters("@FlMCobrancas_A").Value = .FlMCobrancasA Else comando.Parameters("@FlMCobrancas_A").Value = Convert.DBNull

            If (.FlMCobrancasC IsNot Nothing) Then comando.Parameters("@FlMCobrancas_C").Value = .FlMCobrancasC Else comando.Parameters("@FlMCobrancas_C").Value = Convert.DBNull

            ' An empty FlMCobrancasE gives DBNull for @FlMCobrancas_E alone, while its neighbours
            ' keep whatever their own properties held.
            If (.FlMCobrancasE IsNot Nothing) Then comando.Parameters("@FlMCobrancas_E").Value = .FlMCobrancasE Else comando.Parameters("@FlMCobrancas_E").Value = Convert.DBNull

            If (.FlMCobrancasI IsNot Nothing) Then comando.Parameters("@FlMCobrancas_I").Value = .FlMCobrancasI Else comando.Parameters("@FlMCobrancas_I").Value = Convert.DBNull

            ' ColetaDeSangria and ConferenciaDeColetaDeSangria are separate groups with separate
            ' parameters. Setting one never fills the other.
            If (.FlMColetaDeSangriaA IsNot Nothing) Then comando.Parameters("@FlMColetaDeSangria_A").Value = .FlMColetaDeSangriaA Else comando.Parameters("@FlMColetaDeSangria_A").Value = Convert.DBNull

            If (.FlMColetaDeSangriaC IsNot Nothing) Then comando.Parameters("@FlMColetaDeSangria_C").Value = .FlMColetaDeSangriaC Else comando.Parameters("@FlMColetaDeSangria_C").Value = Convert.DBNull

            If (.FlMColetaDeSangriaE IsNot Nothing) Then comando.Parameters("@FlMColetaDeSangria_E").Value = .FlMColetaDeSangriaE Else comando.Parameters("@FlMColetaDeSangria_E").Value = Convert.DBNull

            If (.FlMColetaDeSangriaI IsNot Nothing) Then comando.Parameters("@FlMColetaDeSangria_I").Value = .FlMColetaDeSangriaI Else comando.Parameters("@FlMColetaDeSangria_I").Value = Convert.DBNull

            ' ConCor follows the usual mapping: FlMConCorA becomes @FlMConCor_A, and so on for C,
            ' E and I.
            If (.FlMConCorA IsNot Nothing) Then comando.Parameters("@FlMConCor_A").Value = .FlMConCorA Else comando.Parameters("@FlMConCor_A").Value = Convert.DBNull

            If (.FlMConCorC IsNot Nothing) Then comando.Parameters("@FlMConCor_C").Value = .FlMConCorC Else comando.Parameters("@FlMConCor_C").Value = Convert.DBNull

            If (.FlMConCorE IsNot Nothing) Then comando.Parameters("@FlMConCor_E").Value = .FlMConCorE Else comando.Parameters("@FlMConCor_E").Value = Convert.DBNull

            If (.FlMConCorI IsNot Nothing) Then comando.Parameters("@FlMConCor_I").Value = .FlMConCorI Else comando.Parameters("@FlMConCor_I").Value = Convert.DBNull

            ' These long names must match the prepared command character for character. The
            ' compiler does not check string contents, so a mismatch shows up only when this line
            ' runs.
            If (.FlMConferenciaDeColetaDeSangriaA IsNot Nothing) Then comando.Parameters("@FlMConferenciaDeColetaDeSangria_A").Value = .FlMConferenciaDeColetaDeSangriaA Else comando.Parameters("@FlMConferenciaDeColetaDeSangria_A").Value = Convert.DBNull

            If (.FlMConferenciaDeColetaDeSangriaC IsNot Nothing) Then comando.Parameters("@FlMConferenciaDeColetaDeSangria_C").Value = .FlMConferenciaDeColetaDeSangriaC Else comando.Parameters("@FlMConferenciaDeColetaDeSangria_C").Value = Convert.DBNull

            If (.FlMConferenciaDeColetaDeSangriaE IsNot Nothing) Then comando.Parameters("@FlMConferenciaDeColetaDeSangria_E").Value = .FlMConferenciaDeColetaDeSangriaE Else comando.Parameters("@FlMConferenciaDeColetaDeSangria_E").Value = Convert.DBNull

            If (.FlMConferenciaDeColetaDeSangriaI IsNot Nothing) Then comando.Parameters("@FlMConferenciaDeColetaDeSangria_I").Value = .FlMConferenciaDeColetaDeSangriaI Else comando.Parameters("@FlMConferenciaDeColetaDeSangria_I").Value = Convert.DBNull

            ' ConPag has four parameters like its neighbours. Each one is set from its own
            ' property and from nothing else.
            If (.FlMConPagA IsNot Nothing) Then comando.Parameters("@FlMConPag_A").Value = .FlMConPagA Else comando.Parameters("@FlMConPag_A").Value = Convert.DBNull

            If (.FlMConPagC IsNot Nothing) Then comando.Parameters("@FlMConPag_C").Value = .FlMConPagC Else comando.Parameters("@FlMConPag_C").Value = Convert.DBNull

            If (.FlMConPagE IsNot Nothing) Then comando.Parameters("@FlMConPag_E").Value = .FlMConPagE Else comando.Parameters("@FlMConPag_E").Value = Convert.DBNull

            If (.FlMConPagI IsNot Nothing) Then comando.Parameters("@FlMConPag_I").Value = .FlMConPagI Else comando.Parameters("@FlMConPag_I").Value = Convert.DBNull

            ' ContasAPagar is a different group from ConPag. Similar-looking names still point at
            ' different parameters.
            If (.FlMContasAPagarA IsNot Nothing) Then comando.Parameters("@FlMContasAPagar_A").Value = .FlMContasAPagarA Else comando.Parameters("@FlMContasAPagar_A").Value = Convert.DBNull

            If (.FlMContasAPagarC IsNot Nothing) Then comando.Parameters("@FlMContasAPagar_C").Value = .FlMContasAPagarC Else comando.Parameters("@FlMContasAPagar_C").Value = Convert.DBNull

            If (.FlMContasAPagarE IsNot Nothing) Then comando.Parameters("@FlMContasAPagar_E").Value = .FlMContasAPagarE Else comando.Parameters("@FlMContasAPagar_E").Value = Convert.DBNull

            If (.FlMContasAPagarI IsNot Nothing) Then comando.Parameters("@FlMContasAPagar_I").Value = .FlMContasAPagarI Else comando.Parameters("@FlMContasAPagar_I").Value = Convert.DBNull

            ' This single _I flag sits between two four-suffix groups and has no A, C or E
            ' companion to keep in step with.
            If (.FlMContasReceberLibJurosI IsNot Nothing) Then comando.Parameters("@FlMContasReceberLibJuros_I").Value = .FlMContasReceberLibJurosI Else comando.Parameters("@FlMContasReceberLibJuros_I").Value = Convert.DBNull

            ' The CupomFiscal flags are copied one by one. A value in FlMCupomFiscalA does not
            ' fill any of the other three.
            If (.FlMCupomFiscalA IsNot Nothing) Then comando.Parameters("@FlMCupomFiscal_A").Value = .FlMCupomFiscalA Else comando.Parameters("@FlMCupomFiscal_A").Value = Convert.DBNull

            If (.FlMCupomFiscalC IsNot Nothing) Then comando.Parameters("@FlMCupomFiscal_C").Value = .FlMCupomFiscalC Else comando.Parameters("@FlMCupomFiscal_C").Value = Convert.DBNull

            If (.FlMCupomFiscalE IsNot Nothing) Then comando.Parameters("@FlMCupomFiscal_E").Value = .FlMCupomFiscalE Else comando.Parameters("@FlMCupomFiscal_E").Value = Convert.DBNull

            If (.FlMCupomFiscalI IsNot Nothing) Then comando.Parameters("@FlMCupomFiscal_I").Value = .FlMCupomFiscalI Else comando.Parameters("@FlMCupomFiscal_I").Value = Convert.DBNull

            ' Despesas is another four-suffix group. An empty property becomes DBNull for its own
            ' parameter only.
            If (.FlMDespesasA IsNot Nothing) Then comando.Parameters("@FlMDespesas_A").Value = .FlMDespesasA Else comando.Parameters("@FlMDespesas_A").Value = Convert.DBNull

            If (.FlMDespesasC IsNot Nothing) Then comando.Parameters("@FlMDespesas_C").Value = .FlMDespesasC Else comando.Parameters("@FlMDespesas_C").Value = Convert.DBNull

            If (.FlMDespesasE IsNot Nothing) Then comando.Parameters("@FlMDespesas_E").Value = .FlMDespesasE Else comando.Parameters("@FlMDespesas_E").Value = Convert.DBNull

            If (.FlMDespesasI IsNot Nothing) Then comando.Parameters("@FlMDespesas_I").Value = .FlMDespesasI Else comando.Parameters("@FlMDespesas_I").Value = Convert.DBNull

            ' Each Emprestimo parameter depends only on the property with the same suffix letter.
            If (.FlMEmprestimoA IsNot Nothing) Then comando.Parameters("@FlMEmprestimo_A").Value = .FlMEmprestimoA Else comando.Parameters("@FlMEmprestimo_A").Value = Convert.DBNull

            If (.FlMEmprestimoC IsNot Nothing) Then comando.Parameters("@FlMEmprestimo_C").Value = .FlMEmprestimoC Else comando.Parameters("@FlMEmprestimo_C").Value = Convert.DBNull

            If (.FlMEmprestimoE IsNot Nothing) Then comando.Parameters("@FlMEmprestimo_E").Value = .FlMEmprestimoE Else comando.Parameters("@FlMEmprestimo_E").Value = Convert.DBNull

            If (.FlMEmprestimoI IsNot Nothing) Then comando.Parameters("@FlMEmprestimo_I").Value = .FlMEmprestimoI Else comando.Parameters("@FlMEmprestimo_I").Value = Convert.DBNull

            ' FecCai, with the FlM prefix, and FecDiario, with the FlE prefix, are distinct groups
            ' with distinct parameters.
            If (.FlMFecCaiA IsNot Nothing) Then comando.Parameters("@FlMFecCai_A").Value = .FlMFecCaiA Else comando.Parameters("@FlMFecCai_A").Value = Convert.DBNull

            If (.FlMFecCaiC IsNot Nothing) Then comando.Parameters("@FlMFecCai_C").Value = .FlMFecCaiC Else comando.Parameters("@FlMFecCai_C").Value = Convert.DBNull

            If (.FlMFecCaiE IsNot Nothing) Then comando.Parameters("@FlMFecCai_E").Value = .FlMFecCaiE Else comando.Parameters("@FlMFecCai_E").Value = Convert.DBNull

            If (.FlMFecCaiI IsNot Nothing) Then comando.Parameters("@FlMFecCai_I").Value = .FlMFecCaiI Else comando.Parameters("@FlMFecCai_I").Value = Convert.DBNull

            ' InventarioDeEstoque uses the usual split: FlMInventarioDeEstoqueA becomes
            ' @FlMInventarioDeEstoque_A.
            If (.FlMInventarioDeEstoqueA IsNot Nothing) Then comando.Parameters("@FlMInventarioDeEstoque_A").Value = .FlMInventarioDeEstoqueA Else comando.Parameters("@FlMInventarioDeEstoque_A").Value = Convert.DBNull

            If (.FlMInventarioDeEstoqueC IsNot Nothing) Then comando.Parameters("@FlMInventarioDeEstoque_C").Value = .FlMInventarioDeEstoqueC Else comando.Parameters("@FlMInventarioDeEstoque_C").Value = Convert.DBNull

            If (.FlMInventarioDeEstoqueE IsNot Nothing) Then comando.Parameters("@FlMInventarioDeEstoque_E").Value = .FlMInventarioDeEstoqueE Else comando.Parameters("@FlMInventarioDeEstoque_E").Value = Convert.DBNull

            If (.FlMInventarioDeEstoqueI IsNot Nothing) Then comando.Parameters("@FlMInventarioDeEstoque_I").Value = .FlMInventarioDeEstoqueI Else comando.Parameters("@FlMInventarioDeEstoque_I").Value = Convert.DBNull

            If (.FlMLanBanA IsNot Nothing) Then comando.Parameters("@FlMLanBan_A").Value = .FlMLanBanA Else comando.Parameters("@FlMLanBan_A").Value = Convert.DBNull

            If (.FlMLanBanC IsNot Nothing) Then comando.Parameters("@FlMLanBan_C").Value = .FlMLanBanC Else comando.Parameters("@FlMLanBan_C").Value = Convert.DBNull

            If (.FlMLanBanE IsNot Nothing) Then comando.Parameters("@FlMLanBan_E").Value = .FlMLanBanE Else comando.Parameters("@FlMLanBan_E").Value = Convert.DBNull

            If (.FlMLanBanI IsNot Nothing) Then comando.Parameters("@FlMLanBan_I").Value = .FlMLanBanI Else comando.Parameters("@FlMLanBan_I").Value = Convert.DBNull

            ' This flag and the other unsuffixed Fl names below map to parameters that have no
            ' _A/_C/_E/_I ending.
            If (.FlMLiberarChequeRestricao IsNot Nothing) Then comando.Parameters("@FlMLiberarChequeRestricao").Value = .FlMLiberarChequeRestricao Else comando.Parameters("@FlMLiberarChequeRestricao").Value = Convert.DBNull

            ' NotaEntrada and the NotaSaida group after it are independent. Filling one set leaves
            ' the other to its own properties.
            If (.FlMNotaEntradaA IsNot Nothing) Then comando.Parameters("@FlMNotaEntrada_A").Value = .FlMNotaEntradaA Else comando.Parameters("@FlMNotaEntrada_A").Value = Convert.DBNull

            If (.FlMNotaEntradaC IsNot Nothing) Then comando.Parameters("@FlMNotaEntrada_C").Value = .FlMNotaEntradaC Else comando.Parameters("@FlMNotaEntrada_C").Value = Convert.DBNull

            If (.FlMNotaEntradaE IsNot Nothing) Then comando.Parameters("@FlMNotaEntrada_E").Value = .FlMNotaEntradaE Else comando.Parameters("@FlMNotaEntrada_E").Value = Convert.DBNull

            If (.FlMNotaEntradaI IsNot Nothing) Then comando.Parameters("@FlMNotaEntrada_I").Value = .FlMNotaEntradaI Else comando.Parameters("@FlMNotaEntrada_I").Value = Convert.DBNull

            ' If every NotaSaida property is Nothing, all four @FlMNotaSaida parameters receive
            ' DBNull.
            If (.FlMNotaSaidaA IsNot Nothing) Then comando.Parameters("@FlMNotaSaida_A").Value = .FlMNotaSaidaA Else comando.Parameters("@FlMNotaSaida_A").Value = Convert.DBNull

            If (.FlMNotaSaidaC IsNot Nothing) Then comando.Parameters("@FlMNotaSaida_C").Value = .FlMNotaSaidaC Else comando.Parameters("@FlMNotaSaida_C").Value = Convert.DBNull

            If (.FlMNotaSaidaE IsNot Nothing) Then comando.Parameters("@FlMNotaSaida_E").Value = .FlMNotaSaidaE Else comando.Parameters("@FlMNotaSaida_E").Value = Convert.DBNull

            If (.FlMNotaSaidaI IsNot Nothing) Then comando.Parameters("@FlMNotaSaida_I").Value = .FlMNotaSaidaI Else comando.Parameters("@FlMNotaSaida_I").Value = Convert.DBNull

            ' Here FlMOSA maps to @FlMOS_A. The underscore goes only before the last letter, so
            ' the OS part stays intact.
            If (.FlMOSA IsNot Nothing) Then comando.Parameters("@FlMOS_A").Value = .FlMOSA Else comando.Parameters("@FlMOS_A").Value = Convert.DBNull

            ' FlMOSC, FlMOSE and FlMOSI follow the same split, giving @FlMOS_C, @FlMOS_E and
            ' @FlMOS_I.
            If (.FlMOSC IsNot Nothing) Then comando.Parameters("@FlMOS_C").Value = .FlMOSC Else comando.Parameters("@FlMOS_C").Value = Convert.DBNull

            If (.FlMOSE IsNot Nothing) Then comando.Parameters("@FlMOS_E").Value = .FlMOSE Else comando.Parameters("@FlMOS_E").Value = Convert.DBNull

            If (.FlMOSI IsNot Nothing) Then comando.Parameters("@FlMOS_I").Value = .FlMOSI Else comando.Parameters("@FlMOS_I").Value = Convert.DBNull

            ' Only the _I form exists for payments, position and balance flags in this list.
            If (.FlMPagamentosI IsNot Nothing) Then comando.Parameters("@FlMPagamentos_I").Value = .FlMPagamentosI Else comando.Parameters("@FlMPagamentos_I").Value = Convert.DBNull

            ' Unsuffixed, so the property and parameter names are identical apart from the leading
            ' @.
            If (.FlMPermitidoAfericoes IsNot Nothing) Then comando.Parameters("@FlMPermitidoAfericoes").Value = .FlMPermitidoAfericoes Else comando.Parameters("@FlMPermitidoAfericoes").Value = Convert.DBNull

            ' FlMPosFinI has only this _I parameter. Leaving it empty sends NULL for its single
            ' column.
            If (.FlMPosFinI IsNot Nothing) Then comando.Parameters("@FlMPosFin_I").Value = .FlMPosFinI Else comando.Parameters("@FlMPosFin_I").Value = Convert.DBNull

            ' TraEst is the last FlM four-suffix group in this block, and it is filled the same
            ' way as the others.
            If (.FlMTraEstA IsNot Nothing) Then comando.Parameters("@FlMTraEst_A").Value = .FlMTraEstA Else comando.Parameters("@FlMTraEst_A").Value = Convert.DBNull

            If (.FlMTraEstC IsNot Nothing) Then comando.Parameters("@FlMTraEst_C").Value = .FlMTraEstC Else comando.Parameters("@FlMTraEst_C").Value = Convert.DBNull

            If (.FlMTraEstE IsNot Nothing) Then comando.Parameters("@FlMTraEst_E").Value = .FlMTraEstE Else comando.Parameters("@FlMTraEst_E").Value = Convert.DBNull

            If (.FlMTraEstI IsNot Nothing) Then comando.Parameters("@FlMTraEst_I").Value = .FlMTraEstI Else comando.Parameters("@FlMTraEst_I").Value = Convert.DBNull

            ' The FlPermitidoRel* flags are one per report. Each is written independently, and
            ' Nothing becomes NULL the same way as above.
            If (.FlPermitidoRelAbastecimentos IsNot Nothing) Then comando.Parameters("@FlPermitidoRelAbastecimentos").Value = .FlPermitidoRelAbastecimentos Else comando.Parameters("@FlPermitidoRelAbastecimentos").Value = Convert.DBNull

            ' Each report flag maps to a parameter spelled exactly like the property with @ in
            ' front. No underscore is inserted.
            If (.FlPermitidoRelAfericoes IsNot Nothing) Then comando.Parameters("@FlPermitidoRelAfericoes").Value = .FlPermitidoRelAfericoes Else comando.Parameters("@FlPermitidoRelAfericoes").Value = Convert.DBNull

            If (.FlPermitidoRelCaixaGeral IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCaixaGeral").Value = .FlPermitidoRelCaixaGeral Else comando.Parameters("@FlPermitidoRelCaixaGeral").Value = Convert.DBNull

            If (.FlPermitidoRelCaixasVendasRecebimentos IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCaixasVendasRecebimentos").Value = .FlPermitidoRelCaixasVendasRecebimentos Else comando.Parameters("@FlPermitidoRelCaixasVendasRecebimentos").Value = Convert.DBNull

            If (.FlPermitidoRelCapitalDeGiro IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCapitalDeGiro").Value = .FlPermitidoRelCapitalDeGiro Else comando.Parameters("@FlPermitidoRelCapitalDeGiro").Value = Convert.DBNull

            If (.FlPermitidoRelCheques IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCheques").Value = .FlPermitidoRelCheques Else comando.Parameters("@FlPermitidoRelCheques").Value = Convert.DBNull

            If (.FlPermitidoRelClientes IsNot Nothing) Then comando.Parameters("@FlPermitidoRelClientes").Value = .FlPermitidoRelClientes Else comando.Parameters("@FlPermitidoRelClientes").Value = Convert.DBNull

            If (.FlPermitidoRelCompras IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCompras").Value = .FlPermitidoRelCompras Else comando.Parameters("@FlPermitidoRelCompras").Value = Convert.DBNull

            If (.FlPermitidoRelConciliacaoDosTanques IsNot Nothing) Then comando.Parameters("@FlPermitidoRelConciliacaoDosTanques").Value = .FlPermitidoRelConciliacaoDosTanques Else comando.Parameters("@FlPermitidoRelConciliacaoDosTanques").Value = Convert.DBNull

            If (.FlPermitidoRelContasAPagar IsNot Nothing) Then comando.Parameters("@FlPermitidoRelContasAPagar").Value = .FlPermitidoRelContasAPagar Else comando.Parameters("@FlPermitidoRelContasAPagar").Value = Convert.DBNull

            If (.FlPermitidoRelContasAReceber IsNot Nothing) Then comando.Parameters("@FlPermitidoRelContasAReceber").Value = .FlPermitidoRelContasAReceber Else comando.Parameters("@FlPermitidoRelContasAReceber").Value = Convert.DBNull

            ' The lower-case e in Deentradas appears in both the property and the parameter
            ' string. Only the string has to match the command's spelling.
            If (.FlPermitidoRelControleDeentradas IsNot Nothing) Then comando.Parameters("@FlPermitidoRelControleDeentradas").Value = .FlPermitidoRelControleDeentradas Else comando.Parameters("@FlPermitidoRelControleDeentradas").Value = Convert.DBNull

            If (.FlPermitidoRelCuponsFiscais IsNot Nothing) Then comando.Parameters("@FlPermitidoRelCuponsFiscais").Value = .FlPermitidoRelCuponsFiscais Else comando.Parameters("@FlPermitidoRelCuponsFiscais").Value = Convert.DBNull

            If (.FlPermitidoRelDespesas IsNot Nothing) Then comando.Parameters("@FlPermitidoRelDespesas").Value = .FlPermitidoRelDespesas Else comando.Parameters("@FlPermitidoRelDespesas").Value = Convert.DBNull

            If (.FlPermitidoRelEstoque IsNot Nothing) Then comando.Parameters("@FlPermitidoRelEstoque").Value = .FlPermitidoRelEstoque Else comando.Parameters("@FlPermitidoRelEstoque").Value = Convert.DBNull

            If (.FlPermitidoRelEstoqueDeCombustiveis IsNot Nothing) Then comando.Parameters("@FlPermitidoRelEstoqueDeCombustiveis").Value = .FlPermitidoRelEstoqueDeCombustiveis Else comando.Parameters("@FlPermitidoRelEstoqueDeCombustiveis").Value = Convert.DBNull

            If (.FlPermitidoRelFaturamento IsNot Nothing) Then comando.Parameters("@FlPermitidoRelFaturamento").Value = .FlPermitidoRelFaturamento Else comando.Parameters("@FlPermitidoRelFaturamento").Value = Convert.DBNull

            If (.FlPermitidoRelHistoricoPrecosCombustiveis IsNot Nothing) Then comando.Parameters("@FlPermitidoRelHistoricoPrecosCombustiveis").Value = .FlPermitidoRelHistoricoPrecosCombustiveis Else comando.Parameters("@FlPermitidoRelHistoricoPrecosCombustiveis").Value = Convert.DBNull

            If (.FlPermitidoRelInadimplencia IsNot Nothing) Then comando.Parameters("@FlPermitidoRelInadimplencia").Value = .FlPermitidoRelInadimplencia Else comando.Parameters("@FlPermitidoRelInadimplencia").Value = Convert.DBNull

            ' Like the other report flags, this one is copied as it is. Its neighbours have no
            ' effect on what is sent.
            If (.FlPermitidoRelLMC IsNot Nothing) Then comando.Parameters("@FlPermitidoRelLMC").Value = .FlPermitidoRelLMC Else comando.Parameters("@FlPermitidoRelLMC").Value = Convert.DBNull

            If (.FlPermitidoRelMovimentoDeCombustiveis IsNot Nothing) Then comando.Parameters("@FlPermitidoRelMovimentoDeCombustiveis").Value = .FlPermitidoRelMovimentoDeCombustiveis Else comando.Parameters("@FlPermitidoRelMovimentoDeCombustiveis").Value = Convert.DBNull

            If (.FlPermitidoRelNotasDeEntrada IsNot Nothing) Then comando.Parameters("@FlPermitidoRelNotasDeEntrada").Value = .FlPermitidoRelNotasDeEntrada Else comando.Parameters("@FlPermitidoRelNotasDeEntrada").Value = Convert.DBNull

            If (.FlPermitidoRelNotasDeSaida IsNot Nothing) Then comando.Parameters("@FlPermitidoRelNotasDeSaida").Value = .FlPermitidoRelNotasDeSaida Else comando.Parameters("@FlPermitidoRelNotasDeSaida").Value = Convert.DBNull

            If (.FlPermitidoRelPagamentos IsNot Nothing) Then comando.Parameters("@FlPermitidoRelPagamentos").Value = .FlPermitidoRelPagamentos Else comando.Parameters("@FlPermitidoRelPagamentos").Value = Convert.DBNull

            If (.FlPermitidoRelPrecoNegociado IsNot Nothing) Then comando.Parameters("@FlPermitidoRelPrecoNegociado").Value = .FlPermitidoRelPrecoNegociado Else comando.Parameters("@FlPermitidoRelPrecoNegociado").Value = Convert.DBNull

            If (.FlPermitidoRelPrecos IsNot Nothing) Then comando.Parameters("@FlPermitidoRelPrecos").Value = .FlPermitidoRelPrecos Else comando.Parameters("@FlPermitidoRelPrecos").Value = Convert.DBNull

            If (.FlPermitidoRelPrecoVendaMargem IsNot Nothing) Then comando.Parameters("@FlPermitidoRelPrecoVendaMargem").Value = .FlPermitidoRelPrecoVendaMargem Else comando.Parameters("@FlPermitidoRelPrecoVendaMargem").Value = Convert.DBNull

            If (.FlPermitidoRelRecebimentoVendas IsNot Nothing) Then comando.Parameters("@FlPermitidoRelRecebimentoVendas").Value = .FlPermitidoRelRecebimentoVendas Else comando.Parameters("@FlPermitidoRelRecebimentoVendas").Value = Convert.DBNull

            If (.FlPermitidoRelSugestaoDeCompra IsNot Nothing) Then comando.Parameters("@FlPermitidoRelSugestaoDeCompra").Value = .FlPermitidoRelSugestaoDeCompra Else comando.Parameters("@FlPermitidoRelSugestaoDeCompra").Value = Convert.DBNull

            If (.FlPermitidoRelVeiculos IsNot Nothing) Then comando.Parameters("@FlPermitidoRelVeiculos").Value = .FlPermitidoRelVeiculos Else comando.Parameters("@FlPermitidoRelVeiculos").Value = Convert.DBNull

            ' This is the last report flag. A user with every FlPermitidoRel property empty gets
            ' NULL in each of these columns.
            If (.FlPermitidoRelVendas IsNot Nothing) Then comando.Parameters("@FlPermitidoRelVendas").Value = .FlPermitidoRelVendas Else comando.Parameters("@FlPermitidoRelVendas").Value = Convert.DBNull

            ' FlRBalanceteI uses the FlR prefix and is filled separately from the FlPermitidoRel
            ' flags just written.
            If (.FlRBalanceteI IsNot Nothing) Then comando.Parameters("@FlRBalancete_I").Value = .FlRBalanceteI Else comando.Parameters("@FlRBalancete_I").Value = Convert.DBNull

            ' The Ic_ fields set below use the same "Nothing becomes NULL" rule as the Fl
            ' fields. They differ only in the prefix of the parameter name.
            If (.IcAlterarCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_AlterarCaixaGeral").Value = .IcAlterarCaixaGeral Else comando.Parameters("@Ic_AlterarCaixaGeral").Value = Convert.DBNull

            ' CaixaGeral and CartaFrete each have their own Alterar, Consultar, Excluir and
            ' Incluir parameters. A value for one action sets nothing for the others.
            If (.IcAlterarCartaFrete IsNot Nothing) Then comando.Parameters("@Ic_AlterarCartaFrete").Value = .IcAlterarCartaFrete Else comando.Parameters("@Ic_AlterarCartaFrete").Value = Convert.DBNull

            If (.IcConsultarCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_ConsultarCaixaGeral").Value = .IcConsultarCaixaGeral Else comando.Parameters("@Ic_ConsultarCaixaGeral").Value = Convert.DBNull

            If (.IcConsultarCartaFrete IsNot Nothing) Then comando.Parameters("@Ic_ConsultarCartaFrete").Value = .IcConsultarCartaFrete Else comando.Parameters("@Ic_ConsultarCartaFrete").Value = Convert.DBNull

            ' IcDefinirLimiteCredito is independent of the credit-related Fl flags earlier. This
            ' method keeps no link between them.
            If (.IcDefinirLimiteCredito IsNot Nothing) Then comando.Parameters("@Ic_DefinirLimiteCredito").Value = .IcDefinirLimiteCredito Else comando.Parameters("@Ic_DefinirLimiteCredito").Value = Convert.DBNull

            If (.IcExcluirCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_ExcluirCaixaGeral").Value = .IcExcluirCaixaGeral Else comando.Parameters("@Ic_ExcluirCaixaGeral").Value = Convert.DBNull

            If (.IcExcluirCartaFrete IsNot Nothing) Then comando.Parameters("@Ic_ExcluirCartaFrete").Value = .IcExcluirCartaFrete Else comando.Parameters("@Ic_ExcluirCartaFrete").Value = Convert.DBNull

            If (.IcIncluirCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_IncluirCaixaGeral").Value = .IcIncluirCaixaGeral Else comando.Parameters("@Ic_IncluirCaixaGeral").Value = Convert.DBNull

            ' After this line, all four CaixaGeral actions and all four CartaFrete actions have
            ' been set, alternating between the two for each action.
            If (.IcIncluirCartaFrete IsNot Nothing) Then comando.Parameters("@Ic_IncluirCartaFrete").Value = .IcIncluirCartaFrete Else comando.Parameters("@Ic_IncluirCartaFrete").Value = Convert.DBNull

            ' This line and several below test with IsDBNull instead of IsNot Nothing. That
            ' call is true only for a DBNull value, so these lines are not interchangeable
            ' with the Nothing checks around them.
            If (Not IsDBNull(.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom)) Then comando.Parameters("@Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom").Value = .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom Else comando.Parameters("@Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom").Value = Convert.DBNull

            ' This line goes back to the IsNot Nothing test used by most lines. Conciliar and
            ' Desconciliar for Banco and for CaixaGeral are four separate parameters.
            If (.IcPermitidoConciliarBanco IsNot Nothing) Then comando.Parameters("@Ic_PermitidoConciliarBanco").Value = .IcPermitidoConciliarBanco Else comando.Parameters("@Ic_PermitidoConciliarBanco").Value = Convert.DBNull

            If (.IcPermitidoConciliarCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_PermitidoConciliarCaixaGeral").Value = .IcPermitidoConciliarCaixaGeral Else comando.Parameters("@Ic_PermitidoConciliarCaixaGeral").Value = Convert.DBNull

            If (.IcPermitidoCorrigirValorDasSangrias IsNot Nothing) Then comando.Parameters("@Ic_PermitidoCorrigirValorDasSangrias").Value = .IcPermitidoCorrigirValorDasSangrias Else comando.Parameters("@Ic_PermitidoCorrigirValorDasSangrias").Value = Convert.DBNull

            If (.IcPermitidoDesconciliarBanco IsNot Nothing) Then comando.Parameters("@Ic_PermitidoDesconciliarBanco").Value = .IcPermitidoDesconciliarBanco Else comando.Parameters("@Ic_PermitidoDesconciliarBanco").Value = Convert.DBNull

            If (.IcPermitidoDesconciliarCaixaGeral IsNot Nothing) Then comando.Parameters("@Ic_PermitidoDesconciliarCaixaGeral").Value = .IcPermitidoDesconciliarCaixaGeral Else comando.Parameters("@Ic_PermitidoDesconciliarCaixaGeral").Value = Convert.DBNull

            ' The inventory flag is filled on its own rule and is not tied to the
            ' InventarioDeEstoque group earlier.
            If (.IcPermitidoVisualizarEstoqueNoInventario IsNot Nothing) Then comando.Parameters("@Ic_PermitidoVisualizarEstoqueNoInventario").Value = .IcPermitidoVisualizarEstoqueNoInventario Else comando.Parameters("@Ic_PermitidoVisualizarEstoqueNoInventario").Value = Convert.DBNull

            If (.IcPermitirConciliarTanques IsNot Nothing) Then comando.Parameters("@Ic_PermitirConciliarTanques").Value = .IcPermitirConciliarTanques Else comando.Parameters("@Ic_PermitirConciliarTanques").Value = Convert.DBNull

            If (.IcPermitirLancarOutrosDebitosEOutrosCreditos IsNot Nothing) Then comando.Parameters("@Ic_PermitirLancarOutrosDebitosEOutrosCreditos").Value = .IcPermitirLancarOutrosDebitosEOutrosCreditos Else comando.Parameters("@Ic_PermitirLancarOutrosDebitosEOutrosCreditos").Value = Convert.DBNull

            If (.IcPermitirTransferirEmbalagem IsNot Nothing) Then comando.Parameters("@Ic_PermitirTransferirEmbalagem").Value = .IcPermitirTransferirEmbalagem Else comando.Parameters("@Ic_PermitirTransferirEmbalagem").Value = Convert.DBNull

            ' This is the last of this run of unsuffixed Ic flags. Each one in the run is tested
            ' separately.
            If (.IcPermitirVerAbastecimentoOutrosNoPDV IsNot Nothing) Then comando.Parameters("@Ic_PermitirVerAbastecimentoOutrosNoPDV").Value = .IcPermitirVerAbastecimentoOutrosNoPDV Else comando.Parameters("@Ic_PermitirVerAbastecimentoOutrosNoPDV").Value = Convert.DBNull

            ' A Nullable holding a value is not DBNull, so IsDBNull returns False and the value is
            ' copied, the same outcome the Nothing test gives in that case.
            If (Not IsDBNull(.IcSincronizado)) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            ' The user name is passed as is: it is not trimmed, and it is not checked for
            ' empty or duplicate values here. Any uniqueness rule can only come from the
            ' database, where it would surface as a SqlException below.
            If (.NmUsuario IsNot Nothing) Then comando.Parameters("@Nm_Usuario").Value = .NmUsuario Else comando.Parameters("@Nm_Usuario").Value = Convert.DBNull

            ' When the level holds an ordinary value, say 2, IsDBNull returns False and 2 is sent.
            ' No range check is made on the level here.
            If (Not IsDBNull(.NoNivelAcessoUsuario)) Then comando.Parameters("@No_NivelAcessoUsuario").Value = .NoNivelAcessoUsuario Else comando.Parameters("@No_NivelAcessoUsuario").Value = Convert.DBNull

            ' The discount limit is copied without bounds or rounding. A value such as 12.5 is
            ' passed as 12.5, and any limit on precision comes from the parameter and column
            ' types.
            If (Not IsDBNull(.TxMaximoDescontoCF)) Then comando.Parameters("@Tx_MaximoDescontoCF").Value = .TxMaximoDescontoCF Else comando.Parameters("@Tx_MaximoDescontoCF").Value = Convert.DBNull

            ' The per-item limit is written independently of the limit just set. Nothing here
            ' requires it to be smaller or larger than the other.
            If (Not IsDBNull(.TxMaximoDescontoItemCF)) Then comando.Parameters("@Tx_MaximoDescontoItemCF").Value = .TxMaximoDescontoItemCF Else comando.Parameters("@Tx_MaximoDescontoItemCF").Value = Convert.DBNull

            ' This line is back on the Nothing test. The flag sits between the numeric limits and
            ' the Entregador group and is independent of both.
            If (.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv IsNot Nothing) Then comando.Parameters("@Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv").Value = .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv Else comando.Parameters("@Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv").Value = Convert.DBNull

            ' This group is assigned in the order C, E, I, A. Because binding is by name, the
            ' order has no effect on the statement.
            If (.FlMEntregadorC IsNot Nothing) Then comando.Parameters("@FlMEntregador_C").Value = .FlMEntregadorC Else comando.Parameters("@FlMEntregador_C").Value = Convert.DBNull

            If (.FlMEntregadorE IsNot Nothing) Then comando.Parameters("@FlMEntregador_E").Value = .FlMEntregadorE Else comando.Parameters("@FlMEntregador_E").Value = Convert.DBNull

            If (.FlMEntregadorI IsNot Nothing) Then comando.Parameters("@FlMEntregador_I").Value = .FlMEntregadorI Else comando.Parameters("@FlMEntregador_I").Value = Convert.DBNull

            ' FlMEntregadorA is assigned last in its group. Like the other three, it receives
            ' either the property value or DBNull.
            If (.FlMEntregadorA IsNot Nothing) Then comando.Parameters("@FlMEntregador_A").Value = .FlMEntregadorA Else comando.Parameters("@FlMEntregador_A").Value = Convert.DBNull

            ' Order tracking and loyalty settings are stored in the same user row as the
            ' access flags, so they are written in this same statement.
            If (.IcAndamentoPedido IsNot Nothing) Then comando.Parameters("@Ic_AndamentoPedido").Value = .IcAndamentoPedido Else comando.Parameters("@Ic_AndamentoPedido").Value = Convert.DBNull

            ' IcParametroFidelidade is a single unsuffixed setting, separate from the four-suffix
            ' loyalty groups that follow.
            If (.IcParametroFidelidade IsNot Nothing) Then comando.Parameters("@Ic_ParametroFidelidade").Value = .IcParametroFidelidade Else comando.Parameters("@Ic_ParametroFidelidade").Value = Convert.DBNull

            ' The loyalty groups below each take four suffixed parameters, just like the Fl
            ' groups. Each one is set independently of the others.
            If (.IcRegraPontuacaoI IsNot Nothing) Then comando.Parameters("@Ic_RegraPontuacao_I").Value = .IcRegraPontuacaoI Else comando.Parameters("@Ic_RegraPontuacao_I").Value = Convert.DBNull

            If (.IcRegraPontuacaoA IsNot Nothing) Then comando.Parameters("@Ic_RegraPontuacao_A").Value = .IcRegraPontuacaoA Else comando.Parameters("@Ic_RegraPontuacao_A").Value = Convert.DBNull

            If (.IcRegraPontuacaoC IsNot Nothing) Then comando.Parameters("@Ic_RegraPontuacao_C").Value = .IcRegraPontuacaoC Else comando.Parameters("@Ic_RegraPontuacao_C").Value = Convert.DBNull

            If (.IcRegraPontuacaoE IsNot Nothing) Then comando.Parameters("@Ic_RegraPontuacao_E").Value = .IcRegraPontuacaoE Else comando.Parameters("@Ic_RegraPontuacao_E").Value = Convert.DBNull

            ' ClienteFidelidade is separate from the FlCCliente flags earlier. It uses different
            ' properties and different parameters, and no value is copied between them.
            If (.IcClienteFidelidadeI IsNot Nothing) Then comando.Parameters("@Ic_ClienteFidelidade_I").Value = .IcClienteFidelidadeI Else comando.Parameters("@Ic_ClienteFidelidade_I").Value = Convert.DBNull

            If (.IcClienteFidelidadeA IsNot Nothing) Then comando.Parameters("@Ic_ClienteFidelidade_A").Value = .IcClienteFidelidadeA Else comando.Parameters("@Ic_ClienteFidelidade_A").Value = Convert.DBNull

            If (.IcClienteFidelidadeC IsNot Nothing) Then comando.Parameters("@Ic_ClienteFidelidade_C").Value = .IcClienteFidelidadeC Else comando.Parameters("@Ic_ClienteFidelidade_C").Value = Convert.DBNull

            If (.IcClienteFidelidadeE IsNot Nothing) Then comando.Parameters("@Ic_ClienteFidelidade_E").Value = .IcClienteFidelidadeE Else comando.Parameters("@Ic_ClienteFidelidade_E").Value = Convert.DBNull

            ' Here IcEtiquetaRFIDI becomes @Ic_EtiquetaRFID_I. The Ic prefix gains an underscore
            ' and only the last letter is split off, so RFID stays whole.
            If (.IcEtiquetaRFIDI IsNot Nothing) Then comando.Parameters("@Ic_EtiquetaRFID_I").Value = .IcEtiquetaRFIDI Else comando.Parameters("@Ic_EtiquetaRFID_I").Value = Convert.DBNull

            If (.IcEtiquetaRFIDA IsNot Nothing) Then comando.Parameters("@Ic_EtiquetaRFID_A").Value = .IcEtiquetaRFIDA Else comando.Parameters("@Ic_EtiquetaRFID_A").Value = Convert.DBNull

            If (.IcEtiquetaRFIDC IsNot Nothing) Then comando.Parameters("@Ic_EtiquetaRFID_C").Value = .IcEtiquetaRFIDC Else comando.Parameters("@Ic_EtiquetaRFID_C").Value = Convert.DBNull

            If (.IcEtiquetaRFIDE IsNot Nothing) Then comando.Parameters("@Ic_EtiquetaRFID_E").Value = .IcEtiquetaRFIDE Else comando.Parameters("@Ic_EtiquetaRFID_E").Value = Convert.DBNull

            ' Each PontosFidelidade parameter takes its value from the property with the same
            ' suffix letter and from no other.
            If (.IcPontosFidelidadeI IsNot Nothing) Then comando.Parameters("@Ic_PontosFidelidade_I").Value = .IcPontosFidelidadeI Else comando.Parameters("@Ic_PontosFidelidade_I").Value = Convert.DBNull

            If (.IcPontosFidelidadeA IsNot Nothing) Then comando.Parameters("@Ic_PontosFidelidade_A").Value = .IcPontosFidelidadeA Else comando.Parameters("@Ic_PontosFidelidade_A").Value = Convert.DBNull

            If (.IcPontosFidelidadeC IsNot Nothing) Then comando.Parameters("@Ic_PontosFidelidade_C").Value = .IcPontosFidelidadeC Else comando.Parameters("@Ic_PontosFidelidade_C").Value = Convert.DBNull

            If (.IcPontosFidelidadeE IsNot Nothing) Then comando.Parameters("@Ic_PontosFidelidade_E").Value = .IcPontosFidelidadeE Else comando.Parameters("@Ic_PontosFidelidade_E").Value = Convert.DBNull

            ' ResgateFidelidade is different from the ResgateCheque group filled later. Each has
            ' its own four parameters.
            If (.IcResgateFidelidadeI IsNot Nothing) Then comando.Parameters("@Ic_ResgateFidelidade_I").Value = .IcResgateFidelidadeI Else comando.Parameters("@Ic_ResgateFidelidade_I").Value = Convert.DBNull

            If (.IcResgateFidelidadeA IsNot Nothing) Then comando.Parameters("@Ic_ResgateFidelidade_A").Value = .IcResgateFidelidadeA Else comando.Parameters("@Ic_ResgateFidelidade_A").Value = Convert.DBNull

            If (.IcResgateFidelidadeC IsNot Nothing) Then comando.Parameters("@Ic_ResgateFidelidade_C").Value = .IcResgateFidelidadeC Else comando.Parameters("@Ic_ResgateFidelidade_C").Value = Convert.DBNull

            If (.IcResgateFidelidadeE IsNot Nothing) Then comando.Parameters("@Ic_ResgateFidelidade_E").Value = .IcResgateFidelidadeE Else comando.Parameters("@Ic_ResgateFidelidade_E").Value = Convert.DBNull

            ' The Brinde group follows the same I, A, C, E order as the other loyalty groups.
            If (.IcBrindeI IsNot Nothing) Then comando.Parameters("@Ic_Brinde_I").Value = .IcBrindeI Else comando.Parameters("@Ic_Brinde_I").Value = Convert.DBNull

            If (.IcBrindeA IsNot Nothing) Then comando.Parameters("@Ic_Brinde_A").Value = .IcBrindeA Else comando.Parameters("@Ic_Brinde_A").Value = Convert.DBNull

            If (.IcBrindeC IsNot Nothing) Then comando.Parameters("@Ic_Brinde_C").Value = .IcBrindeC Else comando.Parameters("@Ic_Brinde_C").Value = Convert.DBNull

            ' This closes the last loyalty group. All twenty-four parameters of the six loyalty
            ' groups have now received a value or DBNull.
            If (.IcBrindeE IsNot Nothing) Then comando.Parameters("@Ic_Brinde_E").Value = .IcBrindeE Else comando.Parameters("@Ic_Brinde_E").Value = Convert.DBNull

            ' This free-text value is passed through unchanged, and Nothing becomes NULL. An
            ' empty string is kept as an empty string.
            If (.DsVariavelDeAmbiente IsNot Nothing) Then comando.Parameters("@Ds_VariavelDeAmbiente").Value = .DsVariavelDeAmbiente Else comando.Parameters("@Ds_VariavelDeAmbiente").Value = Convert.DBNull

            ' Several groups from here on exist only in their _C form, such as fuel, stock,
            ' credit, default and payment. Others have all four suffixes, so each group must
            ' be checked against its own set of parameters.
            If (.IcAbastecimentoC IsNot Nothing) Then comando.Parameters("@Ic_Abastecimento_C").Value = .IcAbastecimentoC Else comando.Parameters("@Ic_Abastecimento_C").Value = Convert.DBNull

            ' Adquirente has all four suffixes, unlike IcAbastecimentoC just before it, so four
            ' separate parameters must exist in the prepared command.
            If (.IcAdquirenteA IsNot Nothing) Then comando.Parameters("@Ic_Adquirente_A").Value = .IcAdquirenteA Else comando.Parameters("@Ic_Adquirente_A").Value = Convert.DBNull

            If (.IcAdquirenteC IsNot Nothing) Then comando.Parameters("@Ic_Adquirente_C").Value = .IcAdquirenteC Else comando.Parameters("@Ic_Adquirente_C").Value = Convert.DBNull

            If (.IcAdquirenteE IsNot Nothing) Then comando.Parameters("@Ic_Adquirente_E").Value = .IcAdquirenteE Else comando.Parameters("@Ic_Adquirente_E").Value = Convert.DBNull

            If (.IcAdquirenteI IsNot Nothing) Then comando.Parameters("@Ic_Adquirente_I").Value = .IcAdquirenteI Else comando.Parameters("@Ic_Adquirente_I").Value = Convert.DBNull

            If (.IcChequeTrocoA IsNot Nothing) Then comando.Parameters("@Ic_ChequeTroco_A").Value = .IcChequeTrocoA Else comando.Parameters("@Ic_ChequeTroco_A").Value = Convert.DBNull

            If (.IcChequeTrocoC IsNot Nothing) Then comando.Parameters("@Ic_ChequeTroco_C").Value = .IcChequeTrocoC Else comando.Parameters("@Ic_ChequeTroco_C").Value = Convert.DBNull

            If (.IcChequeTrocoE IsNot Nothing) Then comando.Parameters("@Ic_ChequeTroco_E").Value = .IcChequeTrocoE Else comando.Parameters("@Ic_ChequeTroco_E").Value = Convert.DBNull

            If (.IcChequeTrocoI IsNot Nothing) Then comando.Parameters("@Ic_ChequeTroco_I").Value = .IcChequeTrocoI Else comando.Parameters("@Ic_ChequeTroco_I").Value = Convert.DBNull

            If (.IcConciliacaoCartaoA IsNot Nothing) Then comando.Parameters("@Ic_ConciliacaoCartao_A").Value = .IcConciliacaoCartaoA Else comando.Parameters("@Ic_ConciliacaoCartao_A").Value = Convert.DBNull

            If (.IcConciliacaoCartaoC IsNot Nothing) Then comando.Parameters("@Ic_ConciliacaoCartao_C").Value = .IcConciliacaoCartaoC Else comando.Parameters("@Ic_ConciliacaoCartao_C").Value = Convert.DBNull

            ' IcCtrcA maps to @Ic_Ctrc_A, and the Ctrc part is kept exactly as written.
            If (.IcCtrcA IsNot Nothing) Then comando.Parameters("@Ic_Ctrc_A").Value = .IcCtrcA Else comando.Parameters("@Ic_Ctrc_A").Value = Convert.DBNull

            If (.IcCtrcC IsNot Nothing) Then comando.Parameters("@Ic_Ctrc_C").Value = .IcCtrcC Else comando.Parameters("@Ic_Ctrc_C").Value = Convert.DBNull

            If (.IcCtrcE IsNot Nothing) Then comando.Parameters("@Ic_Ctrc_E").Value = .IcCtrcE Else comando.Parameters("@Ic_Ctrc_E").Value = Convert.DBNull

            If (.IcCtrcI IsNot Nothing) Then comando.Parameters("@Ic_Ctrc_I").Value = .IcCtrcI Else comando.Parameters("@Ic_Ctrc_I").Value = Convert.DBNull

            ' Each Deposito parameter is filled from its own property. An empty one becomes DBNull
            ' without affecting the rest.
            If (.IcDepositoA IsNot Nothing) Then comando.Parameters("@Ic_Deposito_A").Value = .IcDepositoA Else comando.Parameters("@Ic_Deposito_A").Value = Convert.DBNull

            If (.IcDepositoC IsNot Nothing) Then comando.Parameters("@Ic_Deposito_C").Value = .IcDepositoC Else comando.Parameters("@Ic_Deposito_C").Value = Convert.DBNull

            If (.IcDepositoE IsNot Nothing) Then comando.Parameters("@Ic_Deposito_E").Value = .IcDepositoE Else comando.Parameters("@Ic_Deposito_E").Value = Convert.DBNull

            If (.IcDepositoI IsNot Nothing) Then comando.Parameters("@Ic_Deposito_I").Value = .IcDepositoI Else comando.Parameters("@Ic_Deposito_I").Value = Convert.DBNull

            ' Estoque has only a C parameter. Leaving IcEstoqueC empty sends NULL for that single
            ' column.
            If (.IcEstoqueC IsNot Nothing) Then comando.Parameters("@Ic_Estoque_C").Value = .IcEstoqueC Else comando.Parameters("@Ic_Estoque_C").Value = Convert.DBNull

            ' EventoFolhaPagamento is a four-suffix group filled from its own four properties.
            If (.IcEventoFolhaPagamentoA IsNot Nothing) Then comando.Parameters("@Ic_EventoFolhaPagamento_A").Value = .IcEventoFolhaPagamentoA Else comando.Parameters("@Ic_EventoFolhaPagamento_A").Value = Convert.DBNull

            If (.IcEventoFolhaPagamentoC IsNot Nothing) Then comando.Parameters("@Ic_EventoFolhaPagamento_C").Value = .IcEventoFolhaPagamentoC Else comando.Parameters("@Ic_EventoFolhaPagamento_C").Value = Convert.DBNull

            If (.IcEventoFolhaPagamentoE IsNot Nothing) Then comando.Parameters("@Ic_EventoFolhaPagamento_E").Value = .IcEventoFolhaPagamentoE Else comando.Parameters("@Ic_EventoFolhaPagamento_E").Value = Convert.DBNull

            If (.IcEventoFolhaPagamentoI IsNot Nothing) Then comando.Parameters("@Ic_EventoFolhaPagamento_I").Value = .IcEventoFolhaPagamentoI Else comando.Parameters("@Ic_EventoFolhaPagamento_I").Value = Convert.DBNull

            ' This single, unsuffixed flag governs the fiscal file export.
            If (.IcExportacaoArquivoFiscal IsNot Nothing) Then comando.Parameters("@Ic_ExportacaoArquivoFiscal").Value = .IcExportacaoArquivoFiscal Else comando.Parameters("@Ic_ExportacaoArquivoFiscal").Value = Convert.DBNull

            ' FolhaPagamento is a separate group from EventoFolhaPagamento, even though the names
            ' overlap.
            If (.IcFolhaPagamentoA IsNot Nothing) Then comando.Parameters("@Ic_FolhaPagamento_A").Value = .IcFolhaPagamentoA Else comando.Parameters("@Ic_FolhaPagamento_A").Value = Convert.DBNull

            If (.IcFolhaPagamentoC IsNot Nothing) Then comando.Parameters("@Ic_FolhaPagamento_C").Value = .IcFolhaPagamentoC Else comando.Parameters("@Ic_FolhaPagamento_C").Value = Convert.DBNull

            If (.IcFolhaPagamentoE IsNot Nothing) Then comando.Parameters("@Ic_FolhaPagamento_E").Value = .IcFolhaPagamentoE Else comando.Parameters("@Ic_FolhaPagamento_E").Value = Convert.DBNull

            If (.IcFolhaPagamentoI IsNot Nothing) Then comando.Parameters("@Ic_FolhaPagamento_I").Value = .IcFolhaPagamentoI Else comando.Parameters("@Ic_FolhaPagamento_I").Value = Convert.DBNull

            ' GradeComissao has only A and C parameters, like ConciliacaoCartao.
            If (.IcGradeComissaoA IsNot Nothing) Then comando.Parameters("@Ic_GradeComissao_A").Value = .IcGradeComissaoA Else comando.Parameters("@Ic_GradeComissao_A").Value = Convert.DBNull

            If (.IcGradeComissaoC IsNot Nothing) Then comando.Parameters("@Ic_GradeComissao_C").Value = .IcGradeComissaoC Else comando.Parameters("@Ic_GradeComissao_C").Value = Convert.DBNull

            ' Only the _C parameter exists for this group.
            If (.IcHaverC IsNot Nothing) Then comando.Parameters("@Ic_Haver_C").Value = .IcHaverC Else comando.Parameters("@Ic_Haver_C").Value = Convert.DBNull

            ' Inadimplencia has only the C form here. It is independent of
            ' FlPermitidoRelInadimplencia among the report flags.
            If (.IcInadimplenciaC IsNot Nothing) Then comando.Parameters("@Ic_Inadimplencia_C").Value = .IcInadimplenciaC Else comando.Parameters("@Ic_Inadimplencia_C").Value = Convert.DBNull

            ' This one unsuffixed flag covers management information and results together.
            If (.IcInformacoesGerenciaisEResultado IsNot Nothing) Then comando.Parameters("@Ic_InformacoesGerenciaisEResultado").Value = .IcInformacoesGerenciaisEResultado Else comando.Parameters("@Ic_InformacoesGerenciaisEResultado").Value = Convert.DBNull

            If (.IcLancamentoPontoProgramaFidelidadeA IsNot Nothing) Then comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_A").Value = .IcLancamentoPontoProgramaFidelidadeA Else comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_A").Value = Convert.DBNull

            If (.IcLancamentoPontoProgramaFidelidadeC IsNot Nothing) Then comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_C").Value = .IcLancamentoPontoProgramaFidelidadeC Else comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_C").Value = Convert.DBNull

            If (.IcLancamentoPontoProgramaFidelidadeE IsNot Nothing) Then comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_E").Value = .IcLancamentoPontoProgramaFidelidadeE Else comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_E").Value = Convert.DBNull

            If (.IcLancamentoPontoProgramaFidelidadeI IsNot Nothing) Then comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_I").Value = .IcLancamentoPontoProgramaFidelidadeI Else comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_I").Value = Convert.DBNull

            ' MovimentoCombustivel has only the C form. It does not depend on
            ' FlPermitidoRelMovimentoDeCombustiveis, and each of the two columns gets its own
            ' value.
            If (.IcMovimentoCombustivelC IsNot Nothing) Then comando.Parameters("@Ic_MovimentoCombustivel_C").Value = .IcMovimentoCombustivelC Else comando.Parameters("@Ic_MovimentoCombustivel_C").Value = Convert.DBNull

            ' Each NegociacaoPreco parameter comes only from the property with the matching suffix
            ' letter.
            If (.IcNegociacaoPrecoA IsNot Nothing) Then comando.Parameters("@Ic_NegociacaoPreco_A").Value = .IcNegociacaoPrecoA Else comando.Parameters("@Ic_NegociacaoPreco_A").Value = Convert.DBNull

            If (.IcNegociacaoPrecoC IsNot Nothing) Then comando.Parameters("@Ic_NegociacaoPreco_C").Value = .IcNegociacaoPrecoC Else comando.Parameters("@Ic_NegociacaoPreco_C").Value = Convert.DBNull

            If (.IcNegociacaoPrecoE IsNot Nothing) Then comando.Parameters("@Ic_NegociacaoPreco_E").Value = .IcNegociacaoPrecoE Else comando.Parameters("@Ic_NegociacaoPreco_E").Value = Convert.DBNull

            If (.IcNegociacaoPrecoI IsNot Nothing) Then comando.Parameters("@Ic_NegociacaoPreco_I").Value = .IcNegociacaoPrecoI Else comando.Parameters("@Ic_NegociacaoPreco_I").Value = Convert.DBNull

            ' IcPagamentoC has only the C form. FlMPagamentosI and FlPermitidoRelPagamentos are
            ' other parameters and are not derived from this one.
            If (.IcPagamentoC IsNot Nothing) Then comando.Parameters("@Ic_Pagamento_C").Value = .IcPagamentoC Else comando.Parameters("@Ic_Pagamento_C").Value = Convert.DBNull

            If (.IcPrecoC IsNot Nothing) Then comando.Parameters("@Ic_Preco_C").Value = .IcPrecoC Else comando.Parameters("@Ic_Preco_C").Value = Convert.DBNull

            ' Pagamento, Preco and Recebimento each bind a single C parameter, filled one after
            ' another.
            If (.IcRecebimentoC IsNot Nothing) Then comando.Parameters("@Ic_Recebimento_C").Value = .IcRecebimentoC Else comando.Parameters("@Ic_Recebimento_C").Value = Convert.DBNull

            ' Receita is a full four-suffix group. Any one of its properties can be Nothing
            ' without affecting the others.
            If (.IcReceitaA IsNot Nothing) Then comando.Parameters("@Ic_Receita_A").Value = .IcReceitaA Else comando.Parameters("@Ic_Receita_A").Value = Convert.DBNull

            If (.IcReceitaC IsNot Nothing) Then comando.Parameters("@Ic_Receita_C").Value = .IcReceitaC Else comando.Parameters("@Ic_Receita_C").Value = Convert.DBNull

            If (.IcReceitaE IsNot Nothing) Then comando.Parameters("@Ic_Receita_E").Value = .IcReceitaE Else comando.Parameters("@Ic_Receita_E").Value = Convert.DBNull

            If (.IcReceitaI IsNot Nothing) Then comando.Parameters("@Ic_Receita_I").Value = .IcReceitaI Else comando.Parameters("@Ic_Receita_I").Value = Convert.DBNull

            ' ResgateCheque has four parameters, separate from the ResgateFidelidade loyalty
            ' group.
            If (.IcResgateChequeA IsNot Nothing) Then comando.Parameters("@Ic_ResgateCheque_A").Value = .IcResgateChequeA Else comando.Parameters("@Ic_ResgateCheque_A").Value = Convert.DBNull

            If (.IcResgateChequeC IsNot Nothing) Then comando.Parameters("@Ic_ResgateCheque_C").Value = .IcResgateChequeC Else comando.Parameters("@Ic_ResgateCheque_C").Value = Convert.DBNull

            If (.IcResgateChequeE IsNot Nothing) Then comando.Parameters("@Ic_ResgateCheque_E").Value = .IcResgateChequeE Else comando.Parameters("@Ic_ResgateCheque_E").Value = Convert.DBNull

            If (.IcResgateChequeI IsNot Nothing) Then comando.Parameters("@Ic_ResgateCheque_I").Value = .IcResgateChequeI Else comando.Parameters("@Ic_ResgateCheque_I").Value = Convert.DBNull

            ' Resultado has only the C form. It is separate from
            ' IcInformacoesGerenciaisEResultado, which was written earlier.
            If (.IcResultadoC IsNot Nothing) Then comando.Parameters("@Ic_Resultado_C").Value = .IcResultadoC Else comando.Parameters("@Ic_Resultado_C").Value = Convert.DBNull

            If (.IcSaqueA IsNot Nothing) Then comando.Parameters("@Ic_Saque_A").Value = .IcSaqueA Else comando.Parameters("@Ic_Saque_A").Value = Convert.DBNull

            If (.IcSaqueC IsNot Nothing) Then comando.Parameters("@Ic_Saque_C").Value = .IcSaqueC Else comando.Parameters("@Ic_Saque_C").Value = Convert.DBNull

            If (.IcSaqueE IsNot Nothing) Then comando.Parameters("@Ic_Saque_E").Value = .IcSaqueE Else comando.Parameters("@Ic_Saque_E").Value = Convert.DBNull

            ' This closes the Saque group and is the last of the four-suffix Ic groups in this
            ' method.
            If (.IcSaqueI IsNot Nothing) Then comando.Parameters("@Ic_Saque_I").Value = .IcSaqueI Else comando.Parameters("@Ic_Saque_I").Value = Convert.DBNull

            ' This maximum-days value goes through the IsDBNull test rather than a Nothing
            ' test, in the same way as the other numeric limits above.
            If (Not IsDBNull(.QtMaximoDiasPermitidoGerarNfeDeNfce)) Then comando.Parameters("@Qt_MaximoDiasPermitidoGerarNfeDeNfce").Value = .QtMaximoDiasPermitidoGerarNfeDeNfce Else comando.Parameters("@Qt_MaximoDiasPermitidoGerarNfeDeNfce").Value = Convert.DBNull

            ' The four card-closing permissions that follow are separate columns, so each can
            ' be granted on its own.
            If (.IcIncluirFechamentoCartao IsNot Nothing) Then comando.Parameters("@Ic_IncluirFechamentoCartao").Value = .IcIncluirFechamentoCartao Else comando.Parameters("@Ic_IncluirFechamentoCartao").Value = Convert.DBNull

            ' The Alterar card-closing flag is read from its own property, whatever the Incluir
            ' flag just set holds.
            If (.IcAlterarFechamentoCartao IsNot Nothing) Then comando.Parameters("@Ic_AlterarFechamentoCartao").Value = .IcAlterarFechamentoCartao Else comando.Parameters("@Ic_AlterarFechamentoCartao").Value = Convert.DBNull

            If (.IcConsultarFechamentoCartao IsNot Nothing) Then comando.Parameters("@Ic_ConsultarFechamentoCartao").Value = .IcConsultarFechamentoCartao Else comando.Parameters("@Ic_ConsultarFechamentoCartao").Value = Convert.DBNull

            ' Excluir completes the four card-closing actions. Each one that is left empty is
            ' stored as NULL.
            If (.IcExcluirFechamentoCartao IsNot Nothing) Then comando.Parameters("@Ic_ExcluirFechamentoCartao").Value = .IcExcluirFechamentoCartao Else comando.Parameters("@Ic_ExcluirFechamentoCartao").Value = Convert.DBNull

            ' The NFC-e item deletion, cancellation and voiding permissions are independent of
            ' one another and of the card-closing flags.
            If (.IcExcluirItemDeNfce IsNot Nothing) Then comando.Parameters("@Ic_ExcluirItemDeNfce").Value = .IcExcluirItemDeNfce Else comando.Parameters("@Ic_ExcluirItemDeNfce").Value = Convert.DBNull

            ' Cancelling an NFC-e is a separate parameter from deleting an item, so one can be
            ' granted while the other stays NULL.
            If (.IcCancelarNfce IsNot Nothing) Then comando.Parameters("@Ic_CancelarNfce").Value = .IcCancelarNfce Else comando.Parameters("@Ic_CancelarNfce").Value = Convert.DBNull

            ' IcInutilizarNfce is filled the same way as the two NFC-e flags before it, with
            ' Nothing becoming DBNull.
            If (.IcInutilizarNfce IsNot Nothing) Then comando.Parameters("@Ic_InutilizarNfce").Value = .IcInutilizarNfce Else comando.Parameters("@Ic_InutilizarNfce").Value = Convert.DBNull

            ' This is the last parameter filled. When adding a column, add its parameter to
            ' the prepared command as well as a line here.
            If (.IcPermitidoInformarDataAberturaCaixaNoGerencial IsNot Nothing) Then comando.Parameters("@Ic_PermitidoInformarDataAberturaCaixaNoGerencial").Value = .IcPermitidoInformarDataAberturaCaixaNoGerencial Else comando.Parameters("@Ic_PermitidoInformarDataAberturaCaixaNoGerencial").Value = Convert.DBNull

        End With

        ' executa o sql
        Try
            ' The statement runs once. The count of affected rows is not read, so an execution
            ' that changes no row still returns normally to the caller.
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            ' Database errors are rethrown as ExecuteSqlException. Its message is built from
            ' the command text merged with the current parameter values, so the failing values
            ' can be seen. The original SqlException is kept as the inner exception for its
            ' error number and state.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Failures that are not SqlException, such as running the command on a connection
            ' that is not open, are rethrown without being wrapped in ExecuteSqlException.
            Throw ex
        End Try
    End Sub

End Class
