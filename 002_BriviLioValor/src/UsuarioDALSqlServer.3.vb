' Writes one user record back to the database. The update method of the partial
' UsuarioDALSqlServer class takes a UsuarioBO and copies each of its properties into the matching
' named parameter of the command that _consultarComandoAtualizar returns. It then runs that
' command once. Data moves one way only, from the object's properties to the parameter values and
' on to the server, and nothing is read back into the object. The command must already define
' every parameter name used here, so the two methods have to change together. Each value is either
' sent as it stands or replaced by a database null, according to a test chosen per field, and a
' SqlException raised by the run is rethrown as ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL

#Region "Alterar"

    ''' <summary>
    ''' Copies every field of UsuarioBO into the parameters of the update command built by
    ''' _consultarComandoAtualizar, then runs it once. Neither argument is reassigned here, so
    ''' passing them ByRef has no effect on the caller's variables. This method never opens or
    ''' closes the connection and never disposes the command. That work belongs to the caller and to
    ''' _consultarComandoAtualizar.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) Implements IUsuarioDAL._alterar

        ' Comando is declared as the provider-neutral DbCommand, so every parameter access below
        ' goes through the string indexer of DbParameterCollection. The only SqlClient-specific
        ' part of this method is the SqlException catch at the end. The object itself is whatever
        ' _consultarComandoAtualizar builds for BDados.Conexao, and this method only fills it and
        ' runs it.
        Dim Comando As DbCommand
        ' Every parameter below is looked up by name in the collection this call returns. A name
        ' that is missing or spelled differently there fails only at run time, on the line that
        ' uses it, and the compiler gives no warning. When a column is added or renamed, change
        ' the command and this method together.
        Comando = _consultarComandoAtualizar(BDados.Conexao)

        ' Only the three id tests below use the With shorthand (.CdFuncionario and the rest).
        ' Every other line names UsuarioBO in full, so taking out the With block would affect only
        ' those three tests.
        With UsuarioBO

            ' For the three ids, zero means "no value" and is sent as a database null. So the id 0
            ' can never be written through this method. Example: CdFuncionario = 57 sends 57, and
            ' CdFuncionario = 0 sends NULL. If the property is a nullable integer holding Nothing,
            ' the comparison yields Nothing, VB treats that as False, and the Else branch sends
            ' NULL too.
            If .CdFuncionario <> 0 Then
                ' Worked example: with CdFuncionario = 57 the test 57 <> 0 is True and this line
                ' runs. Value is typed Object, so the number is boxed and held as it is. Any
                ' conversion to the parameter's database type happens when ExecuteNonQuery sends
                ' the command, not at this assignment.
                Comando.Parameters("@Cd_Funcionario").Value = UsuarioBO.CdFuncionario
            Else
                ' DBNull is used here and not Nothing because SqlClient treats a parameter whose
                ' Value is Nothing as not supplied and leaves it out of the call. DBNull.Value is
                ' what reaches the server as SQL NULL.
                Comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If

            ' The second id uses the same zero test. The three ids are tested one at a time, so
            ' any mix reaches the command. CdFuncionario = 0 with CdPessoaUsuaria = 12 and
            ' CdUsuario = 5 sends NULL, 12 and 5. Nothing in this method requires one id to be set
            ' when another is.
            If .CdPessoaUsuaria <> 0 Then
                ' If @Cd_PessoaUsuaria were not defined on the command, the name lookup would
                ' throw on this line. That happens before the Try block at the end, so the caller
                ' would see the lookup's own exception rather than an ExecuteSqlException, and the
                ' statement would not run at all.
                Comando.Parameters("@Cd_PessoaUsuaria").Value = UsuarioBO.CdPessoaUsuaria
            Else
                ' This branch runs for CdPessoaUsuaria = 0, and also for Nothing if the property
                ' is a nullable integer. Both cases give the parameter DBNull.Value. After the
                ' update, the column holds NULL wherever the statement writes it from this
                ' parameter.
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' CdUsuario follows the same zero-means-null rule as the other two ids. No check here
            ' stops the update from running when it is zero.
            If .CdUsuario <> 0 Then
                ' CdUsuario reaches the command as @Cd_Usuario, like any other field. The
                ' statement built in _consultarComandoAtualizar decides whether that parameter
                ' picks the row to update, is written as a column, or both. This method does not
                ' decide it.
                Comando.Parameters("@Cd_Usuario").Value = UsuarioBO.CdUsuario
            Else
                ' With CdUsuario = 0 this branch gives @Cd_Usuario the value DBNull. In SQL a
                ' comparison with NULL is never true, so a condition of the form column =
                ' @Cd_Usuario matches no row in that case. ExecuteNonQuery still returns without
                ' error.
                Comando.Parameters("@Cd_Usuario").Value = Convert.DBNull
            End If

            ' The password hash is written exactly as the object holds it. Nothing here computes,
            ' checks or compares it. Only Nothing becomes NULL. An empty string is not Nothing, so
            ' it is sent as an empty string.
            If UsuarioBO.DsCriptoSenha IsNot Nothing Then
                ' DsCriptoSenha is handed over as a String reference. Strings are immutable, so
                ' the text sent is the text the property held at this moment, even if UsuarioBO
                ' changes before ExecuteNonQuery runs. Any hashing or encoding the stored value
                ' needs must be done before this method is called.
                Comando.Parameters("@Ds_CriptoSenha").Value = UsuarioBO.DsCriptoSenha
            Else
                ' Every parameter is assigned on every call, so a property left as Nothing is sent
                ' as NULL and is never skipped. If the update statement sets this column from the
                ' parameter, the stored value is replaced. The object should therefore carry the
                ' full current record and not only the fields that changed.
                Comando.Parameters("@Ds_CriptoSenha").Value = Convert.DBNull
            End If

            ' From here on, nearly every field is tested only against Nothing. In VB, IsNot
            ' Nothing compiles only for reference types and Nullable(Of T), so these properties
            ' are one or the other. Any value that is not Nothing is sent as it is, including
            ' False, zero and the empty string. Only Nothing becomes NULL.
            If UsuarioBO.FlDescontoAbastecimento IsNot Nothing Then
                ' Worked example for a Nullable(Of Boolean) property: True sends True, False sends
                ' False and Nothing sends NULL. A nullable that holds a value is boxed as its
                ' plain underlying type. The parameter therefore receives an ordinary Boolean or
                ' number, never a Nullable wrapper.
                Comando.Parameters("@Fl_DescontoAbastecimento").Value = UsuarioBO.FlDescontoAbastecimento
            Else
                ' DBNull is written here instead of leaving the parameter untouched. A value left
                ' on the command object by an earlier assignment can therefore never be sent in
                ' its place, because every parameter named in this method is overwritten on each
                ' call.
                Comando.Parameters("@Fl_DescontoAbastecimento").Value = Convert.DBNull
            End If

            ' The _A, _C, _E and _I parameters of a group are assigned one by one and do not
            ' depend on each other. Setting one never sets, clears or checks another in this
            ' method. Any rule that ties them together has to be enforced elsewhere.
            If UsuarioBO.FlCBancosA IsNot Nothing Then
                ' Bancos is the first group of four. Each parameter name is the property name with
                ' @ in front and an underscore before the last letter, so FlCBancosA becomes
                ' @FlCBancos_A. The same rule names every suffixed Fl parameter from here down to
                ' the FlMTraEst group.
                Comando.Parameters("@FlCBancos_A").Value = UsuarioBO.FlCBancosA
            Else
                Comando.Parameters("@FlCBancos_A").Value = Convert.DBNull
            End If

            ' These property and parameter names mix "Flc" and "FlC" within the same group. Keep
            ' each parameter name exactly as it is written where the command's parameters are
            ' created, and do not make the casing uniform on one side only.
            If UsuarioBO.FlcBancosC IsNot Nothing Then
                ' Worked example of the mixed spelling: FlcBancosC gives @FlcBancos_C, while
                ' FlCBancosA gives @FlCBancos_A. The underscore rule leaves the case of each
                ' letter alone, so a parameter always copies the case of its own property,
                ' whichever form that property uses.
                Comando.Parameters("@FlcBancos_C").Value = UsuarioBO.FlcBancosC
            Else
                ' Worked example: FlcBancosC = Nothing reaches this line and @FlcBancos_C becomes
                ' DBNull. @FlcBancos_E, just below, still gets its own property's value if that
                ' property is not Nothing.
                Comando.Parameters("@FlcBancos_C").Value = Convert.DBNull
            End If

            ' The _E member uses the lowercase Flc form, like _C, and _I below goes back to FlC.
            ' The four Bancos names therefore split two and two between the spellings, and each
            ' must be looked up exactly as it stands.
            If UsuarioBO.FlcBancosE IsNot Nothing Then
                Comando.Parameters("@FlcBancos_E").Value = UsuarioBO.FlcBancosE
            Else
                Comando.Parameters("@FlcBancos_E").Value = Convert.DBNull
            End If

            ' After this block all four Bancos parameters have been overwritten. Each holds its
            ' own property's value or DBNull, whatever the other three held.
            If UsuarioBO.FlCBancosI IsNot Nothing Then
                Comando.Parameters("@FlCBancos_I").Value = UsuarioBO.FlCBancosI
            Else
                Comando.Parameters("@FlCBancos_I").Value = Convert.DBNull
            End If

            ' Bicos is a full group of four, all spelled FlCBicos. Worked example: if FlCBicosA
            ' holds a value and FlCBicosC holds Nothing, @FlCBicos_A gets that value and
            ' @FlCBicos_C gets DBNull. The _E and _I results depend only on their own properties.
            If UsuarioBO.FlCBicosA IsNot Nothing Then
                Comando.Parameters("@FlCBicos_A").Value = UsuarioBO.FlCBicosA
            Else
                Comando.Parameters("@FlCBicos_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCBicosC IsNot Nothing Then
                Comando.Parameters("@FlCBicos_C").Value = UsuarioBO.FlCBicosC
            Else
                Comando.Parameters("@FlCBicos_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCBicosE IsNot Nothing Then
                Comando.Parameters("@FlCBicos_E").Value = UsuarioBO.FlCBicosE
            Else
                Comando.Parameters("@FlCBicos_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCBicosI IsNot Nothing Then
                Comando.Parameters("@FlCBicos_I").Value = UsuarioBO.FlCBicosI
            Else
                Comando.Parameters("@FlCBicos_I").Value = Convert.DBNull
            End If

            ' CarCob is a full group of four that uses the lowercase Flc spelling for every
            ' member, unlike Bancos, where the spelling is mixed. Each parameter is @FlcCarCob_
            ' plus the last letter of its property, for example FlcCarCobA to @FlcCarCob_A.
            If UsuarioBO.FlcCarCobA IsNot Nothing Then
                Comando.Parameters("@FlcCarCob_A").Value = UsuarioBO.FlcCarCobA
            Else
                Comando.Parameters("@FlcCarCob_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlcCarCobC IsNot Nothing Then
                Comando.Parameters("@FlcCarCob_C").Value = UsuarioBO.FlcCarCobC
            Else
                Comando.Parameters("@FlcCarCob_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlcCarCobE IsNot Nothing Then
                Comando.Parameters("@FlcCarCob_E").Value = UsuarioBO.FlcCarCobE
            Else
                Comando.Parameters("@FlcCarCob_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlcCarCobI IsNot Nothing Then
                Comando.Parameters("@FlcCarCob_I").Value = UsuarioBO.FlcCarCobI
            Else
                Comando.Parameters("@FlcCarCob_I").Value = Convert.DBNull
            End If

            ' Cartao is a full group of four spelled FlCCartao. By the naming rule, FlCCartaoE
            ' drops its final E and gains _E, giving @FlCCartao_E. The double C after Fl is part
            ' of the name and stays.
            If UsuarioBO.FlCCartaoA IsNot Nothing Then
                Comando.Parameters("@FlCCartao_A").Value = UsuarioBO.FlCCartaoA
            Else
                Comando.Parameters("@FlCCartao_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCCartaoC IsNot Nothing Then
                Comando.Parameters("@FlCCartao_C").Value = UsuarioBO.FlCCartaoC
            Else
                Comando.Parameters("@FlCCartao_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCCartaoE IsNot Nothing Then
                Comando.Parameters("@FlCCartao_E").Value = UsuarioBO.FlCCartaoE
            Else
                Comando.Parameters("@FlCCartao_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCCartaoI IsNot Nothing Then
                Comando.Parameters("@FlCCartao_I").Value = UsuarioBO.FlCCartaoI
            Else
                Comando.Parameters("@FlCCartao_I").Value = Convert.DBNull
            End If

            ' Cliente is a full group of four. After it come several lone _I names that also start
            ' with FlCCliente or FlcCliente. Those are separate parameters: @FlCCliente_I and
            ' @FlCClienteCred_I are filled from different properties, and neither affects the
            ' other.
            If UsuarioBO.FlCClienteA IsNot Nothing Then
                Comando.Parameters("@FlCCliente_A").Value = UsuarioBO.FlCClienteA
            Else
                Comando.Parameters("@FlCCliente_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteC IsNot Nothing Then
                Comando.Parameters("@FlCCliente_C").Value = UsuarioBO.FlCClienteC
            Else
                Comando.Parameters("@FlCCliente_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteE IsNot Nothing Then
                Comando.Parameters("@FlCCliente_E").Value = UsuarioBO.FlCClienteE
            Else
                Comando.Parameters("@FlCCliente_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteI IsNot Nothing Then
                Comando.Parameters("@FlCCliente_I").Value = UsuarioBO.FlCClienteI
            Else
                Comando.Parameters("@FlCCliente_I").Value = Convert.DBNull
            End If

            ' This group sends only an _I parameter, with no _A, _C or _E partner. Do not add
            ' partners here unless the command defines them, or the name lookup will fail.
            If UsuarioBO.FlcClienteCobBloqI IsNot Nothing Then
                Comando.Parameters("@FlcClienteCobBloq_I").Value = UsuarioBO.FlcClienteCobBloqI
            Else
                Comando.Parameters("@FlcClienteCobBloq_I").Value = Convert.DBNull
            End If

            ' FlcClienteComI uses the lowercase c, and FlCClienteCredI in the next block uses the
            ' uppercase C. Each parameter copies its own property, giving @FlcClienteCom_I and
            ' @FlCClienteCred_I, and the lookup needs each exactly as written.
            If UsuarioBO.FlcClienteComI IsNot Nothing Then
                Comando.Parameters("@FlcClienteCom_I").Value = UsuarioBO.FlcClienteComI
            Else
                Comando.Parameters("@FlcClienteCom_I").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteCredI IsNot Nothing Then
                Comando.Parameters("@FlCClienteCred_I").Value = UsuarioBO.FlCClienteCredI
            Else
                Comando.Parameters("@FlCClienteCred_I").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteLibCreditoI IsNot Nothing Then
                Comando.Parameters("@FlCClienteLibCredito_I").Value = UsuarioBO.FlCClienteLibCreditoI
            Else
                Comando.Parameters("@FlCClienteLibCredito_I").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCClienteLibVendaCupomAssinadoI IsNot Nothing Then
                Comando.Parameters("@FlCClienteLibVendaCupomAssinado_I").Value = UsuarioBO.FlCClienteLibVendaCupomAssinadoI
            Else
                Comando.Parameters("@FlCClienteLibVendaCupomAssinado_I").Value = Convert.DBNull
            End If

            ' ConBan is a full group of four spelled FlCConBan. As in every group, a member whose
            ' property is Nothing goes out as NULL even when its three partners hold values.
            If UsuarioBO.FlCConBanA IsNot Nothing Then
                Comando.Parameters("@FlCConBan_A").Value = UsuarioBO.FlCConBanA
            Else
                Comando.Parameters("@FlCConBan_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCConBanC IsNot Nothing Then
                Comando.Parameters("@FlCConBan_C").Value = UsuarioBO.FlCConBanC
            Else
                Comando.Parameters("@FlCConBan_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCConBanE IsNot Nothing Then
                Comando.Parameters("@FlCConBan_E").Value = UsuarioBO.FlCConBanE
            Else
                Comando.Parameters("@FlCConBan_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCConBanI IsNot Nothing Then
                Comando.Parameters("@FlCConBan_I").Value = UsuarioBO.FlCConBanI
            Else
                Comando.Parameters("@FlCConBan_I").Value = Convert.DBNull
            End If

            ' The _U suffix appears on only a few parameters. Like every other suffix, it must
            ' match the name defined on the command exactly.
            If UsuarioBO.FlcCondEspecialPrecoU IsNot Nothing Then
                ' FlcCondEspecialPrecoU becomes @FlcCondEspecialPreco_U. The final U is split off
                ' exactly like A, C, E or I, and this name has no partner with any other suffix.
                Comando.Parameters("@FlcCondEspecialPreco_U").Value = UsuarioBO.FlcCondEspecialPrecoU
            Else
                Comando.Parameters("@FlcCondEspecialPreco_U").Value = Convert.DBNull
            End If

            ' Fornecedor is a full group of four spelled FlCFornecedor. A new member for this
            ' group needs its parameter added where the command is built, as well as a property
            ' and a block here. Otherwise this method throws on the new lookup before the
            ' statement runs.
            If UsuarioBO.FlCFornecedorA IsNot Nothing Then
                Comando.Parameters("@FlCFornecedor_A").Value = UsuarioBO.FlCFornecedorA
            Else
                Comando.Parameters("@FlCFornecedor_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFornecedorC IsNot Nothing Then
                Comando.Parameters("@FlCFornecedor_C").Value = UsuarioBO.FlCFornecedorC
            Else
                Comando.Parameters("@FlCFornecedor_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFornecedorE IsNot Nothing Then
                Comando.Parameters("@FlCFornecedor_E").Value = UsuarioBO.FlCFornecedorE
            Else
                Comando.Parameters("@FlCFornecedor_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFornecedorI IsNot Nothing Then
                Comando.Parameters("@FlCFornecedor_I").Value = UsuarioBO.FlCFornecedorI
            Else
                Comando.Parameters("@FlCFornecedor_I").Value = Convert.DBNull
            End If

            ' Funcionario is a full group of four spelled FlCFuncionario. These flags are
            ' unrelated to the CdFuncionario id at the top of the method: that id is tested
            ' against zero, these are tested against Nothing, and each fills a different
            ' parameter.
            If UsuarioBO.FlCFuncionarioA IsNot Nothing Then
                Comando.Parameters("@FlCFuncionario_A").Value = UsuarioBO.FlCFuncionarioA
            Else
                Comando.Parameters("@FlCFuncionario_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFuncionarioC IsNot Nothing Then
                Comando.Parameters("@FlCFuncionario_C").Value = UsuarioBO.FlCFuncionarioC
            Else
                Comando.Parameters("@FlCFuncionario_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFuncionarioE IsNot Nothing Then
                Comando.Parameters("@FlCFuncionario_E").Value = UsuarioBO.FlCFuncionarioE
            Else
                Comando.Parameters("@FlCFuncionario_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCFuncionarioI IsNot Nothing Then
                Comando.Parameters("@FlCFuncionario_I").Value = UsuarioBO.FlCFuncionarioI
            Else
                Comando.Parameters("@FlCFuncionario_I").Value = Convert.DBNull
            End If

            ' A lone _I name. When the property holds Nothing the parameter gets DBNull. Any other
            ' value, False and zero included, is passed on. Nothing else in this method reads this
            ' value or compares it with IcDefinirLimiteCredito further down.
            If UsuarioBO.FlCLiberarLimiteCreditoAcimaValorPadraoI IsNot Nothing Then
                Comando.Parameters("@FlCLiberarLimiteCreditoAcimaValorPadrao_I").Value = UsuarioBO.FlCLiberarLimiteCreditoAcimaValorPadraoI
            Else
                Comando.Parameters("@FlCLiberarLimiteCreditoAcimaValorPadrao_I").Value = Convert.DBNull
            End If

            ' The order of these blocks has no effect on the SQL sent, because each value is
            ' matched to its parameter by name and not by position.
            If UsuarioBO.FlCPonVenA IsNot Nothing Then
                Comando.Parameters("@FlCPonVen_A").Value = UsuarioBO.FlCPonVenA
            Else
                Comando.Parameters("@FlCPonVen_A").Value = Convert.DBNull
            End If

            ' PonVen is a full group of four spelled FlCPonVen. The _A member is set just above,
            ' and _E and _I follow.
            If UsuarioBO.FlCPonVenC IsNot Nothing Then
                Comando.Parameters("@FlCPonVen_C").Value = UsuarioBO.FlCPonVenC
            Else
                Comando.Parameters("@FlCPonVen_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCPonVenE IsNot Nothing Then
                Comando.Parameters("@FlCPonVen_E").Value = UsuarioBO.FlCPonVenE
            Else
                Comando.Parameters("@FlCPonVen_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCPonVenI IsNot Nothing Then
                Comando.Parameters("@FlCPonVen_I").Value = UsuarioBO.FlCPonVenI
            Else
                Comando.Parameters("@FlCPonVen_I").Value = Convert.DBNull
            End If

            ' Produtos is a full group of four spelled FlCProdutos. A missing name in this group
            ' would throw on its lookup line before the statement runs. Parameters already
            ' assigned above would keep the values this call gave them, because nothing here
            ' undoes those assignments.
            If UsuarioBO.FlCProdutosA IsNot Nothing Then
                Comando.Parameters("@FlCProdutos_A").Value = UsuarioBO.FlCProdutosA
            Else
                Comando.Parameters("@FlCProdutos_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCProdutosC IsNot Nothing Then
                Comando.Parameters("@FlCProdutos_C").Value = UsuarioBO.FlCProdutosC
            Else
                Comando.Parameters("@FlCProdutos_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCProdutosE IsNot Nothing Then
                Comando.Parameters("@FlCProdutos_E").Value = UsuarioBO.FlCProdutosE
            Else
                Comando.Parameters("@FlCProdutos_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCProdutosI IsNot Nothing Then
                Comando.Parameters("@FlCProdutos_I").Value = UsuarioBO.FlCProdutosI
            Else
                Comando.Parameters("@FlCProdutos_I").Value = Convert.DBNull
            End If

            ' Secoes is a full group of four spelled FlCSecoes, and each member is tested and
            ' filled without looking at the others.
            If UsuarioBO.FlCSecoesA IsNot Nothing Then
                Comando.Parameters("@FlCSecoes_A").Value = UsuarioBO.FlCSecoesA
            Else
                Comando.Parameters("@FlCSecoes_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCSecoesC IsNot Nothing Then
                Comando.Parameters("@FlCSecoes_C").Value = UsuarioBO.FlCSecoesC
            Else
                Comando.Parameters("@FlCSecoes_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCSecoesE IsNot Nothing Then
                Comando.Parameters("@FlCSecoes_E").Value = UsuarioBO.FlCSecoesE
            Else
                Comando.Parameters("@FlCSecoes_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCSecoesI IsNot Nothing Then
                Comando.Parameters("@FlCSecoes_I").Value = UsuarioBO.FlCSecoesI
            Else
                Comando.Parameters("@FlCSecoes_I").Value = Convert.DBNull
            End If

            ' Usuarios is a full group of four spelled FlCUsuarios. These are plain parameters
            ' like the rest. Nothing here relates them to the CdUsuario of the row being written
            ' or to NoNivelAcessoUsuario.
            If UsuarioBO.FlCUsuariosA IsNot Nothing Then
                Comando.Parameters("@FlCUsuarios_A").Value = UsuarioBO.FlCUsuariosA
            Else
                Comando.Parameters("@FlCUsuarios_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCUsuariosC IsNot Nothing Then
                Comando.Parameters("@FlCUsuarios_C").Value = UsuarioBO.FlCUsuariosC
            Else
                Comando.Parameters("@FlCUsuarios_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCUsuariosE IsNot Nothing Then
                Comando.Parameters("@FlCUsuarios_E").Value = UsuarioBO.FlCUsuariosE
            Else
                Comando.Parameters("@FlCUsuarios_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCUsuariosI IsNot Nothing Then
                Comando.Parameters("@FlCUsuarios_I").Value = UsuarioBO.FlCUsuariosI
            Else
                Comando.Parameters("@FlCUsuarios_I").Value = Convert.DBNull
            End If

            ' Veiculos is the last of the FlC groups, a full set of four spelled FlCVeiculos.
            ' After it, the prefixes change to FlE and FlM.
            If UsuarioBO.FlCVeiculosA IsNot Nothing Then
                Comando.Parameters("@FlCVeiculos_A").Value = UsuarioBO.FlCVeiculosA
            Else
                Comando.Parameters("@FlCVeiculos_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCVeiculosC IsNot Nothing Then
                Comando.Parameters("@FlCVeiculos_C").Value = UsuarioBO.FlCVeiculosC
            Else
                Comando.Parameters("@FlCVeiculos_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCVeiculosE IsNot Nothing Then
                Comando.Parameters("@FlCVeiculos_E").Value = UsuarioBO.FlCVeiculosE
            Else
                Comando.Parameters("@FlCVeiculos_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlCVeiculosI IsNot Nothing Then
                Comando.Parameters("@FlCVeiculos_I").Value = UsuarioBO.FlCVeiculosI
            Else
                Comando.Parameters("@FlCVeiculos_I").Value = Convert.DBNull
            End If

            If UsuarioBO.FlEFaturamentoU IsNot Nothing Then
                Comando.Parameters("@FlEFaturamento_U").Value = UsuarioBO.FlEFaturamentoU
            Else
                Comando.Parameters("@FlEFaturamento_U").Value = Convert.DBNull
            End If

            ' EFecDiario is a full group of four spelled FlEFecDiario, so the prefix here is FlE
            ' rather than FlC or FlM.
            If UsuarioBO.FlEFecDiarioA IsNot Nothing Then
                Comando.Parameters("@FlEFecDiario_A").Value = UsuarioBO.FlEFecDiarioA
            Else
                Comando.Parameters("@FlEFecDiario_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlEFecDiarioC IsNot Nothing Then
                Comando.Parameters("@FlEFecDiario_C").Value = UsuarioBO.FlEFecDiarioC
            Else
                Comando.Parameters("@FlEFecDiario_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlEFecDiarioE IsNot Nothing Then
                Comando.Parameters("@FlEFecDiario_E").Value = UsuarioBO.FlEFecDiarioE
            Else
                Comando.Parameters("@FlEFecDiario_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlEFecDiarioI IsNot Nothing Then
                Comando.Parameters("@FlEFecDiario_I").Value = UsuarioBO.FlEFecDiarioI
            Else
                Comando.Parameters("@FlEFecDiario_I").Value = Convert.DBNull
            End If

            ' The lowercase m in FlmCaixaConferenciaU carries over into @FlmCaixaConferencia_U,
            ' while every group after it uses FlM. Writing the uppercase form here would make the
            ' lookup search for a different string.
            If UsuarioBO.FlmCaixaConferenciaU IsNot Nothing Then
                Comando.Parameters("@FlmCaixaConferencia_U").Value = UsuarioBO.FlmCaixaConferenciaU
            Else
                Comando.Parameters("@FlmCaixaConferencia_U").Value = Convert.DBNull
            End If

            ' MCobrancas opens the run of FlM groups that ends with FlMTraEst. Each name is @FlM
            ' plus the group word, an underscore and the suffix letter, for example
            ' @FlMCobrancas_A.
            If UsuarioBO.FlMCobrancasA IsNot Nothing Then
                Comando.Parameters("@FlMCobrancas_A").Value = UsuarioBO.FlMCobrancasA
            Else
                Comando.Parameters("@FlMCobrancas_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCobrancasC IsNot Nothing Then
                Comando.Parameters("@FlMCobrancas_C").Value = UsuarioBO.FlMCobrancasC
            Else
                Comando.Parameters("@FlMCobrancas_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCobrancasE IsNot Nothing Then
                Comando.Parameters("@FlMCobrancas_E").Value = UsuarioBO.FlMCobrancasE
            Else
                Comando.Parameters("@FlMCobrancas_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCobrancasI IsNot Nothing Then
                Comando.Parameters("@FlMCobrancas_I").Value = UsuarioBO.FlMCobrancasI
            Else
                Comando.Parameters("@FlMCobrancas_I").Value = Convert.DBNull
            End If

            ' MColetaDeSangria is a full group of four. MConferenciaDeColetaDeSangria further down
            ' contains the same words, but it is a separate set of four parameters filled from
            ' separate properties.
            If UsuarioBO.FlMColetaDeSangriaA IsNot Nothing Then
                Comando.Parameters("@FlMColetaDeSangria_A").Value = UsuarioBO.FlMColetaDeSangriaA
            Else
                Comando.Parameters("@FlMColetaDeSangria_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMColetaDeSangriaC IsNot Nothing Then
                Comando.Parameters("@FlMColetaDeSangria_C").Value = UsuarioBO.FlMColetaDeSangriaC
            Else
                Comando.Parameters("@FlMColetaDeSangria_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMColetaDeSangriaE IsNot Nothing Then
                Comando.Parameters("@FlMColetaDeSangria_E").Value = UsuarioBO.FlMColetaDeSangriaE
            Else
                Comando.Parameters("@FlMColetaDeSangria_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMColetaDeSangriaI IsNot Nothing Then
                Comando.Parameters("@FlMColetaDeSangria_I").Value = UsuarioBO.FlMColetaDeSangriaI
            Else
                Comando.Parameters("@FlMColetaDeSangria_I").Value = Convert.DBNull
            End If

            ' MConCor is a full group of four spelled FlMConCor. Worked example: if all four
            ' properties are Nothing, four NULLs are sent. If all four hold values, all four
            ' values are sent. No group is ever skipped as a whole.
            If UsuarioBO.FlMConCorA IsNot Nothing Then
                Comando.Parameters("@FlMConCor_A").Value = UsuarioBO.FlMConCorA
            Else
                Comando.Parameters("@FlMConCor_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConCorC IsNot Nothing Then
                Comando.Parameters("@FlMConCor_C").Value = UsuarioBO.FlMConCorC
            Else
                Comando.Parameters("@FlMConCor_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConCorE IsNot Nothing Then
                Comando.Parameters("@FlMConCor_E").Value = UsuarioBO.FlMConCorE
            Else
                Comando.Parameters("@FlMConCor_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConCorI IsNot Nothing Then
                Comando.Parameters("@FlMConCor_I").Value = UsuarioBO.FlMConCorI
            Else
                Comando.Parameters("@FlMConCor_I").Value = Convert.DBNull
            End If

            ' The longest group name still splits at the last letter only, so
            ' FlMConferenciaDeColetaDeSangriaA gives @FlMConferenciaDeColetaDeSangria_A.
            If UsuarioBO.FlMConferenciaDeColetaDeSangriaA IsNot Nothing Then
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_A").Value = UsuarioBO.FlMConferenciaDeColetaDeSangriaA
            Else
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConferenciaDeColetaDeSangriaC IsNot Nothing Then
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_C").Value = UsuarioBO.FlMConferenciaDeColetaDeSangriaC
            Else
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConferenciaDeColetaDeSangriaE IsNot Nothing Then
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_E").Value = UsuarioBO.FlMConferenciaDeColetaDeSangriaE
            Else
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConferenciaDeColetaDeSangriaI IsNot Nothing Then
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_I").Value = UsuarioBO.FlMConferenciaDeColetaDeSangriaI
            Else
                Comando.Parameters("@FlMConferenciaDeColetaDeSangria_I").Value = Convert.DBNull
            End If

            ' MConPag and the next group, MContasAPagar, are separate sets of four parameters even
            ' though their words overlap. Neither is ever filled from the other's properties.
            If UsuarioBO.FlMConPagA IsNot Nothing Then
                Comando.Parameters("@FlMConPag_A").Value = UsuarioBO.FlMConPagA
            Else
                Comando.Parameters("@FlMConPag_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConPagC IsNot Nothing Then
                Comando.Parameters("@FlMConPag_C").Value = UsuarioBO.FlMConPagC
            Else
                Comando.Parameters("@FlMConPag_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConPagE IsNot Nothing Then
                Comando.Parameters("@FlMConPag_E").Value = UsuarioBO.FlMConPagE
            Else
                Comando.Parameters("@FlMConPag_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMConPagI IsNot Nothing Then
                Comando.Parameters("@FlMConPag_I").Value = UsuarioBO.FlMConPagI
            Else
                Comando.Parameters("@FlMConPag_I").Value = Convert.DBNull
            End If

            ' MContasAPagar is a full group of four. Its _A, _C and _E members are set here and
            ' its _I member comes just after.
            If UsuarioBO.FlMContasAPagarA IsNot Nothing Then
                Comando.Parameters("@FlMContasAPagar_A").Value = UsuarioBO.FlMContasAPagarA
            Else
                Comando.Parameters("@FlMContasAPagar_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMContasAPagarC IsNot Nothing Then
                Comando.Parameters("@FlMContasAPagar_C").Value = UsuarioBO.FlMContasAPagarC
            Else
                Comando.Parameters("@FlMContasAPagar_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMContasAPagarE IsNot Nothing Then
                Comando.Parameters("@FlMContasAPagar_E").Value = UsuarioBO.FlMContasAPagarE
            Else
                Comando.Parameters("@FlMContasAPagar_E").Value = Convert.DBNull
            End If

            ' The _I parameters of each group follow the same Nothing-to-NULL rule as the rest. No
            ' value is filled in from the _A, _C or _E fields of the same group.
            If UsuarioBO.FlMContasAPagarI IsNot Nothing Then
                Comando.Parameters("@FlMContasAPagar_I").Value = UsuarioBO.FlMContasAPagarI
            Else
                Comando.Parameters("@FlMContasAPagar_I").Value = Convert.DBNull
            End If

            ' FlMContasReceberLibJurosI gives @FlMContasReceberLibJuros_I, a lone _I name with no
            ' A, C or E partner.
            If UsuarioBO.FlMContasReceberLibJurosI IsNot Nothing Then
                Comando.Parameters("@FlMContasReceberLibJuros_I").Value = UsuarioBO.FlMContasReceberLibJurosI
            Else
                Comando.Parameters("@FlMContasReceberLibJuros_I").Value = Convert.DBNull
            End If

            ' MCupomFiscal is a full group of four spelled FlMCupomFiscal. In this method it is
            ' unrelated to FlPermitidoRelCuponsFiscais and to the Tx discount limits further down.
            If UsuarioBO.FlMCupomFiscalA IsNot Nothing Then
                Comando.Parameters("@FlMCupomFiscal_A").Value = UsuarioBO.FlMCupomFiscalA
            Else
                Comando.Parameters("@FlMCupomFiscal_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCupomFiscalC IsNot Nothing Then
                Comando.Parameters("@FlMCupomFiscal_C").Value = UsuarioBO.FlMCupomFiscalC
            Else
                Comando.Parameters("@FlMCupomFiscal_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCupomFiscalE IsNot Nothing Then
                Comando.Parameters("@FlMCupomFiscal_E").Value = UsuarioBO.FlMCupomFiscalE
            Else
                Comando.Parameters("@FlMCupomFiscal_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMCupomFiscalI IsNot Nothing Then
                Comando.Parameters("@FlMCupomFiscal_I").Value = UsuarioBO.FlMCupomFiscalI
            Else
                Comando.Parameters("@FlMCupomFiscal_I").Value = Convert.DBNull
            End If

            ' MDespesas is a full group of four. FlPermitidoRelDespesas further down is a separate
            ' parameter filled from a separate property.
            If UsuarioBO.FlMDespesasA IsNot Nothing Then
                Comando.Parameters("@FlMDespesas_A").Value = UsuarioBO.FlMDespesasA
            Else
                Comando.Parameters("@FlMDespesas_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMDespesasC IsNot Nothing Then
                Comando.Parameters("@FlMDespesas_C").Value = UsuarioBO.FlMDespesasC
            Else
                Comando.Parameters("@FlMDespesas_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMDespesasE IsNot Nothing Then
                Comando.Parameters("@FlMDespesas_E").Value = UsuarioBO.FlMDespesasE
            Else
                Comando.Parameters("@FlMDespesas_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMDespesasI IsNot Nothing Then
                Comando.Parameters("@FlMDespesas_I").Value = UsuarioBO.FlMDespesasI
            Else
                Comando.Parameters("@FlMDespesas_I").Value = Convert.DBNull
            End If

            ' MEmprestimo is a full group of four spelled FlMEmprestimo. Each member is set even
            ' when the others in the group are Nothing.
            If UsuarioBO.FlMEmprestimoA IsNot Nothing Then
                Comando.Parameters("@FlMEmprestimo_A").Value = UsuarioBO.FlMEmprestimoA
            Else
                Comando.Parameters("@FlMEmprestimo_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMEmprestimoC IsNot Nothing Then
                Comando.Parameters("@FlMEmprestimo_C").Value = UsuarioBO.FlMEmprestimoC
            Else
                Comando.Parameters("@FlMEmprestimo_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMEmprestimoE IsNot Nothing Then
                Comando.Parameters("@FlMEmprestimo_E").Value = UsuarioBO.FlMEmprestimoE
            Else
                Comando.Parameters("@FlMEmprestimo_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMEmprestimoI IsNot Nothing Then
                Comando.Parameters("@FlMEmprestimo_I").Value = UsuarioBO.FlMEmprestimoI
            Else
                Comando.Parameters("@FlMEmprestimo_I").Value = Convert.DBNull
            End If

            ' MFecCai is a full group of four spelled FlMFecCai, with each member tested on its
            ' own.
            If UsuarioBO.FlMFecCaiA IsNot Nothing Then
                Comando.Parameters("@FlMFecCai_A").Value = UsuarioBO.FlMFecCaiA
            Else
                Comando.Parameters("@FlMFecCai_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMFecCaiC IsNot Nothing Then
                Comando.Parameters("@FlMFecCai_C").Value = UsuarioBO.FlMFecCaiC
            Else
                Comando.Parameters("@FlMFecCai_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMFecCaiE IsNot Nothing Then
                Comando.Parameters("@FlMFecCai_E").Value = UsuarioBO.FlMFecCaiE
            Else
                Comando.Parameters("@FlMFecCai_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMFecCaiI IsNot Nothing Then
                Comando.Parameters("@FlMFecCai_I").Value = UsuarioBO.FlMFecCaiI
            Else
                Comando.Parameters("@FlMFecCai_I").Value = Convert.DBNull
            End If

            ' MInventarioDeEstoque is a full group of four.
            ' IcPermitidoVisualizarEstoqueNoInventario, further down, has its own parameter and is
            ' not derived from these.
            If UsuarioBO.FlMInventarioDeEstoqueA IsNot Nothing Then
                Comando.Parameters("@FlMInventarioDeEstoque_A").Value = UsuarioBO.FlMInventarioDeEstoqueA
            Else
                Comando.Parameters("@FlMInventarioDeEstoque_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMInventarioDeEstoqueC IsNot Nothing Then
                Comando.Parameters("@FlMInventarioDeEstoque_C").Value = UsuarioBO.FlMInventarioDeEstoqueC
            Else
                Comando.Parameters("@FlMInventarioDeEstoque_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMInventarioDeEstoqueE IsNot Nothing Then
                Comando.Parameters("@FlMInventarioDeEstoque_E").Value = UsuarioBO.FlMInventarioDeEstoqueE
            Else
                Comando.Parameters("@FlMInventarioDeEstoque_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMInventarioDeEstoqueI IsNot Nothing Then
                Comando.Parameters("@FlMInventarioDeEstoque_I").Value = UsuarioBO.FlMInventarioDeEstoqueI
            Else
                Comando.Parameters("@FlMInventarioDeEstoque_I").Value = Convert.DBNull
            End If

            ' MLanBan is a full group of four spelled FlMLanBan.
            If UsuarioBO.FlMLanBanA IsNot Nothing Then
                Comando.Parameters("@FlMLanBan_A").Value = UsuarioBO.FlMLanBanA
            Else
                Comando.Parameters("@FlMLanBan_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMLanBanC IsNot Nothing Then
                Comando.Parameters("@FlMLanBan_C").Value = UsuarioBO.FlMLanBanC
            Else
                Comando.Parameters("@FlMLanBan_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMLanBanE IsNot Nothing Then
                Comando.Parameters("@FlMLanBan_E").Value = UsuarioBO.FlMLanBanE
            Else
                Comando.Parameters("@FlMLanBan_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMLanBanI IsNot Nothing Then
                Comando.Parameters("@FlMLanBan_I").Value = UsuarioBO.FlMLanBanI
            Else
                Comando.Parameters("@FlMLanBan_I").Value = Convert.DBNull
            End If

            ' This parameter name has no underscore and no suffix. It is the property name with
            ' "@" in front, and it must stay that way to match the command.
            If UsuarioBO.FlMLiberarChequeRestricao IsNot Nothing Then
                Comando.Parameters("@FlMLiberarChequeRestricao").Value = UsuarioBO.FlMLiberarChequeRestricao
            Else
                Comando.Parameters("@FlMLiberarChequeRestricao").Value = Convert.DBNull
            End If

            ' MNotaEntrada is a full group of four, followed by MNotaSaida, also four. The two
            ' groups share no parameters.
            If UsuarioBO.FlMNotaEntradaA IsNot Nothing Then
                Comando.Parameters("@FlMNotaEntrada_A").Value = UsuarioBO.FlMNotaEntradaA
            Else
                Comando.Parameters("@FlMNotaEntrada_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaEntradaC IsNot Nothing Then
                Comando.Parameters("@FlMNotaEntrada_C").Value = UsuarioBO.FlMNotaEntradaC
            Else
                Comando.Parameters("@FlMNotaEntrada_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaEntradaE IsNot Nothing Then
                Comando.Parameters("@FlMNotaEntrada_E").Value = UsuarioBO.FlMNotaEntradaE
            Else
                Comando.Parameters("@FlMNotaEntrada_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaEntradaI IsNot Nothing Then
                Comando.Parameters("@FlMNotaEntrada_I").Value = UsuarioBO.FlMNotaEntradaI
            Else
                Comando.Parameters("@FlMNotaEntrada_I").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaSaidaA IsNot Nothing Then
                Comando.Parameters("@FlMNotaSaida_A").Value = UsuarioBO.FlMNotaSaidaA
            Else
                Comando.Parameters("@FlMNotaSaida_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaSaidaC IsNot Nothing Then
                Comando.Parameters("@FlMNotaSaida_C").Value = UsuarioBO.FlMNotaSaidaC
            Else
                Comando.Parameters("@FlMNotaSaida_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaSaidaE IsNot Nothing Then
                Comando.Parameters("@FlMNotaSaida_E").Value = UsuarioBO.FlMNotaSaidaE
            Else
                Comando.Parameters("@FlMNotaSaida_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMNotaSaidaI IsNot Nothing Then
                Comando.Parameters("@FlMNotaSaida_I").Value = UsuarioBO.FlMNotaSaidaI
            Else
                Comando.Parameters("@FlMNotaSaida_I").Value = Convert.DBNull
            End If

            ' Worked example of where the split falls: FlMOSA ends in A, so it reads as FlMOS plus
            ' A and the parameter is @FlMOS_A. FlMOSC, FlMOSE and FlMOSI give @FlMOS_C, @FlMOS_E
            ' and @FlMOS_I in the same way.
            If UsuarioBO.FlMOSA IsNot Nothing Then
                Comando.Parameters("@FlMOS_A").Value = UsuarioBO.FlMOSA
            Else
                Comando.Parameters("@FlMOS_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMOSC IsNot Nothing Then
                Comando.Parameters("@FlMOS_C").Value = UsuarioBO.FlMOSC
            Else
                Comando.Parameters("@FlMOS_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMOSE IsNot Nothing Then
                Comando.Parameters("@FlMOS_E").Value = UsuarioBO.FlMOSE
            Else
                Comando.Parameters("@FlMOS_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMOSI IsNot Nothing Then
                Comando.Parameters("@FlMOS_I").Value = UsuarioBO.FlMOSI
            Else
                Comando.Parameters("@FlMOS_I").Value = Convert.DBNull
            End If

            ' FlMPagamentosI gives @FlMPagamentos_I, a lone _I name. IcPagamentoC, further down,
            ' is a different name with its own parameter.
            If UsuarioBO.FlMPagamentosI IsNot Nothing Then
                Comando.Parameters("@FlMPagamentos_I").Value = UsuarioBO.FlMPagamentosI
            Else
                Comando.Parameters("@FlMPagamentos_I").Value = Convert.DBNull
            End If

            ' Like the block above, this name has no suffix. A suffix added on this side alone
            ' would make the lookup fail.
            If UsuarioBO.FlMPermitidoAfericoes IsNot Nothing Then
                Comando.Parameters("@FlMPermitidoAfericoes").Value = UsuarioBO.FlMPermitidoAfericoes
            Else
                Comando.Parameters("@FlMPermitidoAfericoes").Value = Convert.DBNull
            End If

            ' FlMPosFinI gives @FlMPosFin_I, another lone _I name with no partners.
            If UsuarioBO.FlMPosFinI IsNot Nothing Then
                Comando.Parameters("@FlMPosFin_I").Value = UsuarioBO.FlMPosFinI
            Else
                Comando.Parameters("@FlMPosFin_I").Value = Convert.DBNull
            End If

            ' MTraEst is the last FlM group, a full set of four spelled FlMTraEst.
            If UsuarioBO.FlMTraEstA IsNot Nothing Then
                Comando.Parameters("@FlMTraEst_A").Value = UsuarioBO.FlMTraEstA
            Else
                Comando.Parameters("@FlMTraEst_A").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMTraEstC IsNot Nothing Then
                Comando.Parameters("@FlMTraEst_C").Value = UsuarioBO.FlMTraEstC
            Else
                Comando.Parameters("@FlMTraEst_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMTraEstE IsNot Nothing Then
                Comando.Parameters("@FlMTraEst_E").Value = UsuarioBO.FlMTraEstE
            Else
                Comando.Parameters("@FlMTraEst_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMTraEstI IsNot Nothing Then
                Comando.Parameters("@FlMTraEst_I").Value = UsuarioBO.FlMTraEstI
            Else
                Comando.Parameters("@FlMTraEst_I").Value = Convert.DBNull
            End If

            ' The report flags from here down use the property name with "@" in front and no
            ' underscore. Do not apply the underscore-and-suffix pattern of the groups above to
            ' them.
            If UsuarioBO.FlPermitidoRelAbastecimentos IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelAbastecimentos").Value = UsuarioBO.FlPermitidoRelAbastecimentos
            Else
                Comando.Parameters("@FlPermitidoRelAbastecimentos").Value = Convert.DBNull
            End If

            ' Each report flag is one parameter with no partners. A report flag that is Nothing
            ' goes out as NULL whatever the module flags above hold, because no value here is
            ' filled in from another.
            If UsuarioBO.FlPermitidoRelAfericoes IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelAfericoes").Value = UsuarioBO.FlPermitidoRelAfericoes
            Else
                Comando.Parameters("@FlPermitidoRelAfericoes").Value = Convert.DBNull
            End If

            ' @FlPermitidoRelCaixaGeral is filled only from FlPermitidoRelCaixaGeral. The single
            ' CaixaGeral flags further down fill their own parameters and never feed this one.
            If UsuarioBO.FlPermitidoRelCaixaGeral IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCaixaGeral").Value = UsuarioBO.FlPermitidoRelCaixaGeral
            Else
                Comando.Parameters("@FlPermitidoRelCaixaGeral").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelCaixasVendasRecebimentos IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCaixasVendasRecebimentos").Value = UsuarioBO.FlPermitidoRelCaixasVendasRecebimentos
            Else
                Comando.Parameters("@FlPermitidoRelCaixasVendasRecebimentos").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelCapitalDeGiro IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCapitalDeGiro").Value = UsuarioBO.FlPermitidoRelCapitalDeGiro
            Else
                Comando.Parameters("@FlPermitidoRelCapitalDeGiro").Value = Convert.DBNull
            End If

            ' RelCheques is separate from the ChequeTroco group and from
            ' FlMLiberarChequeRestricao, and each fills its own parameter.
            If UsuarioBO.FlPermitidoRelCheques IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCheques").Value = UsuarioBO.FlPermitidoRelCheques
            Else
                Comando.Parameters("@FlPermitidoRelCheques").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelClientes IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelClientes").Value = UsuarioBO.FlPermitidoRelClientes
            Else
                Comando.Parameters("@FlPermitidoRelClientes").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelCompras IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCompras").Value = UsuarioBO.FlPermitidoRelCompras
            Else
                Comando.Parameters("@FlPermitidoRelCompras").Value = Convert.DBNull
            End If

            ' RelConciliacaoDosTanques is separate from IcPermitirConciliarTanques below. The two
            ' are tested and sent independently.
            If UsuarioBO.FlPermitidoRelConciliacaoDosTanques IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelConciliacaoDosTanques").Value = UsuarioBO.FlPermitidoRelConciliacaoDosTanques
            Else
                Comando.Parameters("@FlPermitidoRelConciliacaoDosTanques").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelContasAPagar IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelContasAPagar").Value = UsuarioBO.FlPermitidoRelContasAPagar
            Else
                Comando.Parameters("@FlPermitidoRelContasAPagar").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelContasAReceber IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelContasAReceber").Value = UsuarioBO.FlPermitidoRelContasAReceber
            Else
                Comando.Parameters("@FlPermitidoRelContasAReceber").Value = Convert.DBNull
            End If

            ' The lowercase "e" in "Deentradas" is part of both names as they stand. The parameter
            ' lookup depends on that exact spelling.
            If UsuarioBO.FlPermitidoRelControleDeentradas IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelControleDeentradas").Value = UsuarioBO.FlPermitidoRelControleDeentradas
            Else
                Comando.Parameters("@FlPermitidoRelControleDeentradas").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelCuponsFiscais IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelCuponsFiscais").Value = UsuarioBO.FlPermitidoRelCuponsFiscais
            Else
                Comando.Parameters("@FlPermitidoRelCuponsFiscais").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelDespesas IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelDespesas").Value = UsuarioBO.FlPermitidoRelDespesas
            Else
                Comando.Parameters("@FlPermitidoRelDespesas").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelEstoque IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelEstoque").Value = UsuarioBO.FlPermitidoRelEstoque
            Else
                Comando.Parameters("@FlPermitidoRelEstoque").Value = Convert.DBNull
            End If

            ' RelEstoque and RelEstoqueDeCombustiveis are distinct whole names. The lookup matches
            ' the full string, never a prefix, so one cannot be filled in place of the other.
            If UsuarioBO.FlPermitidoRelEstoqueDeCombustiveis IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelEstoqueDeCombustiveis").Value = UsuarioBO.FlPermitidoRelEstoqueDeCombustiveis
            Else
                Comando.Parameters("@FlPermitidoRelEstoqueDeCombustiveis").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelFaturamento IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelFaturamento").Value = UsuarioBO.FlPermitidoRelFaturamento
            Else
                Comando.Parameters("@FlPermitidoRelFaturamento").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelHistoricoPrecosCombustiveis IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelHistoricoPrecosCombustiveis").Value = UsuarioBO.FlPermitidoRelHistoricoPrecosCombustiveis
            Else
                Comando.Parameters("@FlPermitidoRelHistoricoPrecosCombustiveis").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelInadimplencia IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelInadimplencia").Value = UsuarioBO.FlPermitidoRelInadimplencia
            Else
                Comando.Parameters("@FlPermitidoRelInadimplencia").Value = Convert.DBNull
            End If

            ' RelLMC keeps its capital letters as written, so the parameter is @FlPermitidoRelLMC.
            ' Because the report flags take no underscore, the trailing C is part of the name and
            ' not a suffix.
            If UsuarioBO.FlPermitidoRelLMC IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelLMC").Value = UsuarioBO.FlPermitidoRelLMC
            Else
                Comando.Parameters("@FlPermitidoRelLMC").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelMovimentoDeCombustiveis IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelMovimentoDeCombustiveis").Value = UsuarioBO.FlPermitidoRelMovimentoDeCombustiveis
            Else
                Comando.Parameters("@FlPermitidoRelMovimentoDeCombustiveis").Value = Convert.DBNull
            End If

            ' RelNotasDeEntrada and RelNotasDeSaida are separate from the FlMNotaEntrada and
            ' FlMNotaSaida groups, and none of them is filled from another.
            If UsuarioBO.FlPermitidoRelNotasDeEntrada IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelNotasDeEntrada").Value = UsuarioBO.FlPermitidoRelNotasDeEntrada
            Else
                Comando.Parameters("@FlPermitidoRelNotasDeEntrada").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelNotasDeSaida IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelNotasDeSaida").Value = UsuarioBO.FlPermitidoRelNotasDeSaida
            Else
                Comando.Parameters("@FlPermitidoRelNotasDeSaida").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelPagamentos IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelPagamentos").Value = UsuarioBO.FlPermitidoRelPagamentos
            Else
                Comando.Parameters("@FlPermitidoRelPagamentos").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelPrecoNegociado IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelPrecoNegociado").Value = UsuarioBO.FlPermitidoRelPrecoNegociado
            Else
                Comando.Parameters("@FlPermitidoRelPrecoNegociado").Value = Convert.DBNull
            End If

            ' FlPermitidoRelPrecos, FlPermitidoRelPrecoNegociado and
            ' FlPermitidoRelPrecoVendaMargem are three whole names. Each fills its own parameter,
            ' and one is never used in place of another.
            If UsuarioBO.FlPermitidoRelPrecos IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelPrecos").Value = UsuarioBO.FlPermitidoRelPrecos
            Else
                Comando.Parameters("@FlPermitidoRelPrecos").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelPrecoVendaMargem IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelPrecoVendaMargem").Value = UsuarioBO.FlPermitidoRelPrecoVendaMargem
            Else
                Comando.Parameters("@FlPermitidoRelPrecoVendaMargem").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelRecebimentoVendas IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelRecebimentoVendas").Value = UsuarioBO.FlPermitidoRelRecebimentoVendas
            Else
                Comando.Parameters("@FlPermitidoRelRecebimentoVendas").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelSugestaoDeCompra IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelSugestaoDeCompra").Value = UsuarioBO.FlPermitidoRelSugestaoDeCompra
            Else
                Comando.Parameters("@FlPermitidoRelSugestaoDeCompra").Value = Convert.DBNull
            End If

            If UsuarioBO.FlPermitidoRelVeiculos IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelVeiculos").Value = UsuarioBO.FlPermitidoRelVeiculos
            Else
                Comando.Parameters("@FlPermitidoRelVeiculos").Value = Convert.DBNull
            End If

            ' FlPermitidoRelVendas is the last report flag. The FlR and Ic names after it use
            ' different naming patterns.
            If UsuarioBO.FlPermitidoRelVendas IsNot Nothing Then
                Comando.Parameters("@FlPermitidoRelVendas").Value = UsuarioBO.FlPermitidoRelVendas
            Else
                Comando.Parameters("@FlPermitidoRelVendas").Value = Convert.DBNull
            End If


            ' This flag sits apart from the report flags but follows the same rule: Nothing
            ' becomes NULL, and anything else is sent unchanged.
            If UsuarioBO.FlRBalanceteI IsNot Nothing Then
                Comando.Parameters("@FlRBalancete_I").Value = UsuarioBO.FlRBalanceteI
            Else
                Comando.Parameters("@FlRBalancete_I").Value = Convert.DBNull
            End If

            ' The Ic_ parameters put an underscore after "Ic", while the property names do not. So
            ' the property name cannot be turned into the parameter name by simply adding "@".
            If UsuarioBO.IcAlterarCaixaGeral IsNot Nothing Then
                ' Worked example for single flags: IcAlterarCaixaGeral becomes
                ' @Ic_AlterarCaixaGeral. There is no underscore before the last letter, because
                ' these flags carry no suffix.
                Comando.Parameters("@Ic_AlterarCaixaGeral").Value = UsuarioBO.IcAlterarCaixaGeral
            Else
                Comando.Parameters("@Ic_AlterarCaixaGeral").Value = Convert.DBNull
            End If

            ' CaixaGeral and CartaFrete each appear as four single flags named by the action
            ' (Alterar, Consultar, Excluir and Incluir) rather than as a group with suffix
            ' letters. Each is its own parameter with its own Nothing test.
            If UsuarioBO.IcAlterarCartaFrete IsNot Nothing Then
                Comando.Parameters("@Ic_AlterarCartaFrete").Value = UsuarioBO.IcAlterarCartaFrete
            Else
                Comando.Parameters("@Ic_AlterarCartaFrete").Value = Convert.DBNull
            End If

            If UsuarioBO.IcConsultarCaixaGeral IsNot Nothing Then
                Comando.Parameters("@Ic_ConsultarCaixaGeral").Value = UsuarioBO.IcConsultarCaixaGeral
            Else
                Comando.Parameters("@Ic_ConsultarCaixaGeral").Value = Convert.DBNull
            End If

            If UsuarioBO.IcConsultarCartaFrete IsNot Nothing Then
                Comando.Parameters("@Ic_ConsultarCartaFrete").Value = UsuarioBO.IcConsultarCartaFrete
            Else
                Comando.Parameters("@Ic_ConsultarCartaFrete").Value = Convert.DBNull
            End If

            ' IcDefinirLimiteCredito fills @Ic_DefinirLimiteCredito and nothing else. It is not
            ' combined with FlCLiberarLimiteCreditoAcimaValorPadraoI above.
            If UsuarioBO.IcDefinirLimiteCredito IsNot Nothing Then
                Comando.Parameters("@Ic_DefinirLimiteCredito").Value = UsuarioBO.IcDefinirLimiteCredito
            Else
                Comando.Parameters("@Ic_DefinirLimiteCredito").Value = Convert.DBNull
            End If

            If UsuarioBO.IcExcluirCaixaGeral IsNot Nothing Then
                Comando.Parameters("@Ic_ExcluirCaixaGeral").Value = UsuarioBO.IcExcluirCaixaGeral
            Else
                Comando.Parameters("@Ic_ExcluirCaixaGeral").Value = Convert.DBNull
            End If

            If UsuarioBO.IcExcluirCartaFrete IsNot Nothing Then
                Comando.Parameters("@Ic_ExcluirCartaFrete").Value = UsuarioBO.IcExcluirCartaFrete
            Else
                Comando.Parameters("@Ic_ExcluirCartaFrete").Value = Convert.DBNull
            End If

            If UsuarioBO.IcIncluirCaixaGeral IsNot Nothing Then
                Comando.Parameters("@Ic_IncluirCaixaGeral").Value = UsuarioBO.IcIncluirCaixaGeral
            Else
                Comando.Parameters("@Ic_IncluirCaixaGeral").Value = Convert.DBNull
            End If

            If UsuarioBO.IcIncluirCartaFrete IsNot Nothing Then
                Comando.Parameters("@Ic_IncluirCartaFrete").Value = UsuarioBO.IcIncluirCartaFrete
            Else
                Comando.Parameters("@Ic_IncluirCartaFrete").Value = Convert.DBNull
            End If

            ' This block tests for DBNull rather than for Nothing. IsDBNull returns True only when
            ' the value is DBNull.Value. When the property holds Nothing or any ordinary value,
            ' the first branch runs and that value is copied to the parameter as it is.
            If Not IsDBNull(UsuarioBO.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom) Then
                Comando.Parameters("@Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom").Value = UsuarioBO.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom
            Else
                Comando.Parameters("@Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom").Value = Convert.DBNull
            End If

            ' From here the plain Nothing test applies again. Tests on neighbouring fields differ,
            ' so check which test a field uses before copying a block as a template.
            If UsuarioBO.IcPermitidoConciliarBanco IsNot Nothing Then
                ' IcPermitidoConciliarBanco and IcPermitidoDesconciliarBanco, like the CaixaGeral
                ' pair after them, are separate parameters. Setting one does not set or clear its
                ' opposite.
                Comando.Parameters("@Ic_PermitidoConciliarBanco").Value = UsuarioBO.IcPermitidoConciliarBanco
            Else
                Comando.Parameters("@Ic_PermitidoConciliarBanco").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitidoConciliarCaixaGeral IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoConciliarCaixaGeral").Value = UsuarioBO.IcPermitidoConciliarCaixaGeral
            Else
                Comando.Parameters("@Ic_PermitidoConciliarCaixaGeral").Value = Convert.DBNull
            End If

            ' IcPermitidoCorrigirValorDasSangrias is independent of the two Sangria groups above
            ' and fills only @Ic_PermitidoCorrigirValorDasSangrias.
            If UsuarioBO.IcPermitidoCorrigirValorDasSangrias IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoCorrigirValorDasSangrias").Value = UsuarioBO.IcPermitidoCorrigirValorDasSangrias
            Else
                Comando.Parameters("@Ic_PermitidoCorrigirValorDasSangrias").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitidoDesconciliarBanco IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoDesconciliarBanco").Value = UsuarioBO.IcPermitidoDesconciliarBanco
            Else
                Comando.Parameters("@Ic_PermitidoDesconciliarBanco").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitidoDesconciliarCaixaGeral IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoDesconciliarCaixaGeral").Value = UsuarioBO.IcPermitidoDesconciliarCaixaGeral
            Else
                Comando.Parameters("@Ic_PermitidoDesconciliarCaixaGeral").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitidoVisualizarEstoqueNoInventario IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoVisualizarEstoqueNoInventario").Value = UsuarioBO.IcPermitidoVisualizarEstoqueNoInventario
            Else
                Comando.Parameters("@Ic_PermitidoVisualizarEstoqueNoInventario").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitirConciliarTanques IsNot Nothing Then
                Comando.Parameters("@Ic_PermitirConciliarTanques").Value = UsuarioBO.IcPermitirConciliarTanques
            Else
                Comando.Parameters("@Ic_PermitirConciliarTanques").Value = Convert.DBNull
            End If

            ' Long Ic names still take exactly one underscore, after Ic, so
            ' IcPermitirLancarOutrosDebitosEOutrosCreditos gives
            ' @Ic_PermitirLancarOutrosDebitosEOutrosCreditos.
            If UsuarioBO.IcPermitirLancarOutrosDebitosEOutrosCreditos IsNot Nothing Then
                Comando.Parameters("@Ic_PermitirLancarOutrosDebitosEOutrosCreditos").Value = UsuarioBO.IcPermitirLancarOutrosDebitosEOutrosCreditos
            Else
                Comando.Parameters("@Ic_PermitirLancarOutrosDebitosEOutrosCreditos").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPermitirTransferirEmbalagem IsNot Nothing Then
                Comando.Parameters("@Ic_PermitirTransferirEmbalagem").Value = UsuarioBO.IcPermitirTransferirEmbalagem
            Else
                Comando.Parameters("@Ic_PermitirTransferirEmbalagem").Value = Convert.DBNull
            End If

            ' The trailing PDV is part of this name, not a suffix letter, so the parameter is
            ' @Ic_PermitirVerAbastecimentoOutrosNoPDV with no underscore before it.
            If UsuarioBO.IcPermitirVerAbastecimentoOutrosNoPDV IsNot Nothing Then
                Comando.Parameters("@Ic_PermitirVerAbastecimentoOutrosNoPDV").Value = UsuarioBO.IcPermitirVerAbastecimentoOutrosNoPDV
            Else
                Comando.Parameters("@Ic_PermitirVerAbastecimentoOutrosNoPDV").Value = Convert.DBNull
            End If

            ' Same DBNull test as above. Unless IcSincronizado already holds DBNull.Value, its
            ' value is copied as it stands, whether that is True, False or Nothing.
            If Not IsDBNull(UsuarioBO.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = UsuarioBO.IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' The user name is sent with no trimming, case change or length check. An empty string
            ' is stored as an empty string, not NULL. A name too long for the column is left to
            ' the parameter definition and the server to handle.
            If UsuarioBO.NmUsuario IsNot Nothing Then
                ' NmUsuario becomes @Nm_Usuario. The test is only IsNot Nothing, so a name made of
                ' spaces is sent as spaces. Nothing here checks whether the same name is already
                ' stored under a different CdUsuario.
                Comando.Parameters("@Nm_Usuario").Value = UsuarioBO.NmUsuario
            Else
                Comando.Parameters("@Nm_Usuario").Value = Convert.DBNull
            End If

            ' Same DBNull test. No range check is made on the access level here. Whatever number
            ' the object holds, zero and negatives included, is sent.
            If Not IsDBNull(UsuarioBO.NoNivelAcessoUsuario) Then
                ' Worked example: NoNivelAcessoUsuario = 3 gives @No_NivelAcessoUsuario = 3. The
                ' name gains one underscore after the leading No, the same pattern as Cd_, Ds_,
                ' Nm_, Tx_ and Qt_ elsewhere in this method.
                Comando.Parameters("@No_NivelAcessoUsuario").Value = UsuarioBO.NoNivelAcessoUsuario
            Else
                Comando.Parameters("@No_NivelAcessoUsuario").Value = Convert.DBNull
            End If

            ' Same DBNull test. The two discount limits are sent as they are, with no range check
            ' and no comparison between the whole-coupon limit and the per-item limit.
            If Not IsDBNull(UsuarioBO.TxMaximoDescontoCF) Then
                ' TxMaximoDescontoCF becomes @Tx_MaximoDescontoCF. CF is part of the name, not a
                ' suffix letter, so no underscore goes before it. A value the parameter's type
                ' cannot hold is not caught here: it can fail no earlier than ExecuteNonQuery, and
                ' only a SqlException is wrapped there.
                Comando.Parameters("@Tx_MaximoDescontoCF").Value = UsuarioBO.TxMaximoDescontoCF
            Else
                Comando.Parameters("@Tx_MaximoDescontoCF").Value = Convert.DBNull
            End If

            If Not IsDBNull(UsuarioBO.TxMaximoDescontoItemCF) Then
                ' Example: TxMaximoDescontoCF = 10 with TxMaximoDescontoItemCF = 15 reaches the
                ' command as 10 and 15. The second name adds Item before CF and is its own
                ' parameter.
                Comando.Parameters("@Tx_MaximoDescontoItemCF").Value = UsuarioBO.TxMaximoDescontoItemCF
            Else
                Comando.Parameters("@Tx_MaximoDescontoItemCF").Value = Convert.DBNull
            End If

            ' This field and those after it are not in alphabetical order. That is harmless
            ' because values are matched by name, and new fields can be added anywhere inside the
            ' With block.
            If UsuarioBO.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv IsNot Nothing Then
                Comando.Parameters("@Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv").Value = UsuarioBO.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv
            Else
                Comando.Parameters("@Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv").Value = Convert.DBNull
            End If

            ' The Entregador parameters are set in the order C, E, I, A. Order does not matter;
            ' what matters is that all four names exist on the command.
            If UsuarioBO.FlMEntregadorC IsNot Nothing Then
                ' Each Entregador parameter is @FlMEntregador_ plus the final letter of its
                ' property, so FlMEntregadorC gives @FlMEntregador_C. These keep the FlM naming
                ' even though they sit among Ic names.
                Comando.Parameters("@FlMEntregador_C").Value = UsuarioBO.FlMEntregadorC
            Else
                Comando.Parameters("@FlMEntregador_C").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMEntregadorE IsNot Nothing Then
                Comando.Parameters("@FlMEntregador_E").Value = UsuarioBO.FlMEntregadorE
            Else
                Comando.Parameters("@FlMEntregador_E").Value = Convert.DBNull
            End If

            If UsuarioBO.FlMEntregadorI IsNot Nothing Then
                Comando.Parameters("@FlMEntregador_I").Value = UsuarioBO.FlMEntregadorI
            Else
                Comando.Parameters("@FlMEntregador_I").Value = Convert.DBNull
            End If

            ' The _A member closes the Entregador group. After it all four have been overwritten,
            ' so moving this block earlier would send exactly the same values.
            If UsuarioBO.FlMEntregadorA IsNot Nothing Then
                Comando.Parameters("@FlMEntregador_A").Value = UsuarioBO.FlMEntregadorA
            Else
                Comando.Parameters("@FlMEntregador_A").Value = Convert.DBNull
            End If

            ' Single flags without a suffix, such as this one, share the Nothing-to-NULL rule and
            ' the underscore-after-"Ic" naming.
            If UsuarioBO.IcAndamentoPedido IsNot Nothing Then
                ' IcAndamentoPedido and IcParametroFidelidade below are single flags. Each
                ' parameter adds only the underscore after Ic, giving @Ic_AndamentoPedido and
                ' @Ic_ParametroFidelidade.
                Comando.Parameters("@Ic_AndamentoPedido").Value = UsuarioBO.IcAndamentoPedido
            Else
                Comando.Parameters("@Ic_AndamentoPedido").Value = Convert.DBNull
            End If

            If UsuarioBO.IcParametroFidelidade IsNot Nothing Then
                Comando.Parameters("@Ic_ParametroFidelidade").Value = UsuarioBO.IcParametroFidelidade
            Else
                Comando.Parameters("@Ic_ParametroFidelidade").Value = Convert.DBNull
            End If

            ' The RegraPontuacao, ClienteFidelidade, EtiquetaRFID, PontosFidelidade,
            ' ResgateFidelidade and Brinde groups each set I, A, C and E independently. No one
            ' flag here is derived from another.
            If UsuarioBO.IcRegraPontuacaoI IsNot Nothing Then
                ' Worked example of the double underscore: IcRegraPontuacaoI becomes
                ' @Ic_RegraPontuacao_I, with one underscore after Ic and one before the suffix.
                ' Every Ic group with suffixes in this method is named this way.
                Comando.Parameters("@Ic_RegraPontuacao_I").Value = UsuarioBO.IcRegraPontuacaoI
            Else
                Comando.Parameters("@Ic_RegraPontuacao_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcRegraPontuacaoA IsNot Nothing Then
                Comando.Parameters("@Ic_RegraPontuacao_A").Value = UsuarioBO.IcRegraPontuacaoA
            Else
                Comando.Parameters("@Ic_RegraPontuacao_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcRegraPontuacaoC IsNot Nothing Then
                Comando.Parameters("@Ic_RegraPontuacao_C").Value = UsuarioBO.IcRegraPontuacaoC
            Else
                Comando.Parameters("@Ic_RegraPontuacao_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcRegraPontuacaoE IsNot Nothing Then
                Comando.Parameters("@Ic_RegraPontuacao_E").Value = UsuarioBO.IcRegraPontuacaoE
            Else
                Comando.Parameters("@Ic_RegraPontuacao_E").Value = Convert.DBNull
            End If

            ' ClienteFidelidade is set in I, A, C, E order, each parameter being
            ' @Ic_ClienteFidelidade_ plus the letter. It is separate from the Fl Cliente groups
            ' above.
            If UsuarioBO.IcClienteFidelidadeI IsNot Nothing Then
                Comando.Parameters("@Ic_ClienteFidelidade_I").Value = UsuarioBO.IcClienteFidelidadeI
            Else
                Comando.Parameters("@Ic_ClienteFidelidade_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcClienteFidelidadeA IsNot Nothing Then
                Comando.Parameters("@Ic_ClienteFidelidade_A").Value = UsuarioBO.IcClienteFidelidadeA
            Else
                Comando.Parameters("@Ic_ClienteFidelidade_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcClienteFidelidadeC IsNot Nothing Then
                Comando.Parameters("@Ic_ClienteFidelidade_C").Value = UsuarioBO.IcClienteFidelidadeC
            Else
                Comando.Parameters("@Ic_ClienteFidelidade_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcClienteFidelidadeE IsNot Nothing Then
                Comando.Parameters("@Ic_ClienteFidelidade_E").Value = UsuarioBO.IcClienteFidelidadeE
            Else
                Comando.Parameters("@Ic_ClienteFidelidade_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEtiquetaRFIDI IsNot Nothing Then
                Comando.Parameters("@Ic_EtiquetaRFID_I").Value = UsuarioBO.IcEtiquetaRFIDI
            Else
                Comando.Parameters("@Ic_EtiquetaRFID_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEtiquetaRFIDA IsNot Nothing Then
                Comando.Parameters("@Ic_EtiquetaRFID_A").Value = UsuarioBO.IcEtiquetaRFIDA
            Else
                Comando.Parameters("@Ic_EtiquetaRFID_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEtiquetaRFIDC IsNot Nothing Then
                Comando.Parameters("@Ic_EtiquetaRFID_C").Value = UsuarioBO.IcEtiquetaRFIDC
            Else
                Comando.Parameters("@Ic_EtiquetaRFID_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEtiquetaRFIDE IsNot Nothing Then
                Comando.Parameters("@Ic_EtiquetaRFID_E").Value = UsuarioBO.IcEtiquetaRFIDE
            Else
                Comando.Parameters("@Ic_EtiquetaRFID_E").Value = Convert.DBNull
            End If

            ' PontosFidelidade is a full group of four. It is distinct from
            ' LancamentoPontoProgramaFidelidade further down, which has four parameters of its
            ' own.
            If UsuarioBO.IcPontosFidelidadeI IsNot Nothing Then
                Comando.Parameters("@Ic_PontosFidelidade_I").Value = UsuarioBO.IcPontosFidelidadeI
            Else
                Comando.Parameters("@Ic_PontosFidelidade_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPontosFidelidadeA IsNot Nothing Then
                Comando.Parameters("@Ic_PontosFidelidade_A").Value = UsuarioBO.IcPontosFidelidadeA
            Else
                Comando.Parameters("@Ic_PontosFidelidade_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPontosFidelidadeC IsNot Nothing Then
                Comando.Parameters("@Ic_PontosFidelidade_C").Value = UsuarioBO.IcPontosFidelidadeC
            Else
                Comando.Parameters("@Ic_PontosFidelidade_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPontosFidelidadeE IsNot Nothing Then
                Comando.Parameters("@Ic_PontosFidelidade_E").Value = UsuarioBO.IcPontosFidelidadeE
            Else
                Comando.Parameters("@Ic_PontosFidelidade_E").Value = Convert.DBNull
            End If

            ' ResgateFidelidade is a full group of four. ResgateCheque, later on, is a different
            ' group with different parameters.
            If UsuarioBO.IcResgateFidelidadeI IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateFidelidade_I").Value = UsuarioBO.IcResgateFidelidadeI
            Else
                Comando.Parameters("@Ic_ResgateFidelidade_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateFidelidadeA IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateFidelidade_A").Value = UsuarioBO.IcResgateFidelidadeA
            Else
                Comando.Parameters("@Ic_ResgateFidelidade_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateFidelidadeC IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateFidelidade_C").Value = UsuarioBO.IcResgateFidelidadeC
            Else
                Comando.Parameters("@Ic_ResgateFidelidade_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateFidelidadeE IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateFidelidade_E").Value = UsuarioBO.IcResgateFidelidadeE
            Else
                Comando.Parameters("@Ic_ResgateFidelidade_E").Value = Convert.DBNull
            End If

            ' Brinde is the last group set in I, A, C, E order, and all four of its members are
            ' overwritten on each call.
            If UsuarioBO.IcBrindeI IsNot Nothing Then
                Comando.Parameters("@Ic_Brinde_I").Value = UsuarioBO.IcBrindeI
            Else
                Comando.Parameters("@Ic_Brinde_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcBrindeA IsNot Nothing Then
                Comando.Parameters("@Ic_Brinde_A").Value = UsuarioBO.IcBrindeA
            Else
                Comando.Parameters("@Ic_Brinde_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcBrindeC IsNot Nothing Then
                Comando.Parameters("@Ic_Brinde_C").Value = UsuarioBO.IcBrindeC
            Else
                Comando.Parameters("@Ic_Brinde_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcBrindeE IsNot Nothing Then
                Comando.Parameters("@Ic_Brinde_E").Value = UsuarioBO.IcBrindeE
            Else
                Comando.Parameters("@Ic_Brinde_E").Value = Convert.DBNull
            End If

            ' This text value is sent as it is. Only Nothing becomes NULL, and an empty string is
            ' stored as empty.
            If UsuarioBO.DsVariavelDeAmbiente IsNot Nothing Then
                ' DsVariavelDeAmbiente fills @Ds_VariavelDeAmbiente. This method neither reads nor
                ' expands the text; it only moves the string into the parameter.
                Comando.Parameters("@Ds_VariavelDeAmbiente").Value = UsuarioBO.DsVariavelDeAmbiente
            Else
                Comando.Parameters("@Ds_VariavelDeAmbiente").Value = Convert.DBNull
            End If

            ' Some groups from here on send only one or two suffixes, such as _C only, or _A and
            ' _C only. Before adding the missing suffixes, make sure the command defines them.
            If UsuarioBO.IcAbastecimentoC IsNot Nothing Then
                ' IcAbastecimentoC gives the lone @Ic_Abastecimento_C. It is not tied to
                ' FlDescontoAbastecimento or FlPermitidoRelAbastecimentos, which fill their own
                ' parameters.
                Comando.Parameters("@Ic_Abastecimento_C").Value = UsuarioBO.IcAbastecimentoC
            Else
                Comando.Parameters("@Ic_Abastecimento_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcAdquirenteA IsNot Nothing Then
                Comando.Parameters("@Ic_Adquirente_A").Value = UsuarioBO.IcAdquirenteA
            Else
                Comando.Parameters("@Ic_Adquirente_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcAdquirenteC IsNot Nothing Then
                Comando.Parameters("@Ic_Adquirente_C").Value = UsuarioBO.IcAdquirenteC
            Else
                Comando.Parameters("@Ic_Adquirente_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcAdquirenteE IsNot Nothing Then
                Comando.Parameters("@Ic_Adquirente_E").Value = UsuarioBO.IcAdquirenteE
            Else
                Comando.Parameters("@Ic_Adquirente_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcAdquirenteI IsNot Nothing Then
                Comando.Parameters("@Ic_Adquirente_I").Value = UsuarioBO.IcAdquirenteI
            Else
                Comando.Parameters("@Ic_Adquirente_I").Value = Convert.DBNull
            End If

            ' ChequeTroco is a full group of four spelled IcChequeTroco, and each member is tested
            ' for Nothing on its own.
            If UsuarioBO.IcChequeTrocoA IsNot Nothing Then
                Comando.Parameters("@Ic_ChequeTroco_A").Value = UsuarioBO.IcChequeTrocoA
            Else
                Comando.Parameters("@Ic_ChequeTroco_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcChequeTrocoC IsNot Nothing Then
                Comando.Parameters("@Ic_ChequeTroco_C").Value = UsuarioBO.IcChequeTrocoC
            Else
                Comando.Parameters("@Ic_ChequeTroco_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcChequeTrocoE IsNot Nothing Then
                Comando.Parameters("@Ic_ChequeTroco_E").Value = UsuarioBO.IcChequeTrocoE
            Else
                Comando.Parameters("@Ic_ChequeTroco_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcChequeTrocoI IsNot Nothing Then
                Comando.Parameters("@Ic_ChequeTroco_I").Value = UsuarioBO.IcChequeTrocoI
            Else
                Comando.Parameters("@Ic_ChequeTroco_I").Value = Convert.DBNull
            End If

            ' Only _A and _C exist for this group. There are no _E or _I parameters to set.
            If UsuarioBO.IcConciliacaoCartaoA IsNot Nothing Then
                Comando.Parameters("@Ic_ConciliacaoCartao_A").Value = UsuarioBO.IcConciliacaoCartaoA
            Else
                Comando.Parameters("@Ic_ConciliacaoCartao_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcConciliacaoCartaoC IsNot Nothing Then
                Comando.Parameters("@Ic_ConciliacaoCartao_C").Value = UsuarioBO.IcConciliacaoCartaoC
            Else
                Comando.Parameters("@Ic_ConciliacaoCartao_C").Value = Convert.DBNull
            End If

            ' IcCtrcA gives @Ic_Ctrc_A. The mixed case of Ctrc is kept as written, and this group
            ' has all four suffixes.
            If UsuarioBO.IcCtrcA IsNot Nothing Then
                Comando.Parameters("@Ic_Ctrc_A").Value = UsuarioBO.IcCtrcA
            Else
                Comando.Parameters("@Ic_Ctrc_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcCtrcC IsNot Nothing Then
                Comando.Parameters("@Ic_Ctrc_C").Value = UsuarioBO.IcCtrcC
            Else
                Comando.Parameters("@Ic_Ctrc_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcCtrcE IsNot Nothing Then
                Comando.Parameters("@Ic_Ctrc_E").Value = UsuarioBO.IcCtrcE
            Else
                Comando.Parameters("@Ic_Ctrc_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcCtrcI IsNot Nothing Then
                Comando.Parameters("@Ic_Ctrc_I").Value = UsuarioBO.IcCtrcI
            Else
                Comando.Parameters("@Ic_Ctrc_I").Value = Convert.DBNull
            End If

            ' Deposito is a full group of four, with names running from @Ic_Deposito_A to
            ' @Ic_Deposito_I.
            If UsuarioBO.IcDepositoA IsNot Nothing Then
                Comando.Parameters("@Ic_Deposito_A").Value = UsuarioBO.IcDepositoA
            Else
                Comando.Parameters("@Ic_Deposito_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcDepositoC IsNot Nothing Then
                Comando.Parameters("@Ic_Deposito_C").Value = UsuarioBO.IcDepositoC
            Else
                Comando.Parameters("@Ic_Deposito_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcDepositoE IsNot Nothing Then
                Comando.Parameters("@Ic_Deposito_E").Value = UsuarioBO.IcDepositoE
            Else
                Comando.Parameters("@Ic_Deposito_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcDepositoI IsNot Nothing Then
                Comando.Parameters("@Ic_Deposito_I").Value = UsuarioBO.IcDepositoI
            Else
                Comando.Parameters("@Ic_Deposito_I").Value = Convert.DBNull
            End If

            ' IcEstoqueC gives the lone @Ic_Estoque_C, separate from FlPermitidoRelEstoque and
            ' from the MInventarioDeEstoque group.
            If UsuarioBO.IcEstoqueC IsNot Nothing Then
                Comando.Parameters("@Ic_Estoque_C").Value = UsuarioBO.IcEstoqueC
            Else
                Comando.Parameters("@Ic_Estoque_C").Value = Convert.DBNull
            End If

            ' EventoFolhaPagamento is a full group of four. It is distinct from FolhaPagamento,
            ' which follows the single ExportacaoArquivoFiscal flag and has four parameters of its
            ' own.
            If UsuarioBO.IcEventoFolhaPagamentoA IsNot Nothing Then
                Comando.Parameters("@Ic_EventoFolhaPagamento_A").Value = UsuarioBO.IcEventoFolhaPagamentoA
            Else
                Comando.Parameters("@Ic_EventoFolhaPagamento_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEventoFolhaPagamentoC IsNot Nothing Then
                Comando.Parameters("@Ic_EventoFolhaPagamento_C").Value = UsuarioBO.IcEventoFolhaPagamentoC
            Else
                Comando.Parameters("@Ic_EventoFolhaPagamento_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEventoFolhaPagamentoE IsNot Nothing Then
                Comando.Parameters("@Ic_EventoFolhaPagamento_E").Value = UsuarioBO.IcEventoFolhaPagamentoE
            Else
                Comando.Parameters("@Ic_EventoFolhaPagamento_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcEventoFolhaPagamentoI IsNot Nothing Then
                Comando.Parameters("@Ic_EventoFolhaPagamento_I").Value = UsuarioBO.IcEventoFolhaPagamentoI
            Else
                Comando.Parameters("@Ic_EventoFolhaPagamento_I").Value = Convert.DBNull
            End If

            ' A single flag with no suffix, following the same Nothing test.
            If UsuarioBO.IcExportacaoArquivoFiscal IsNot Nothing Then
                Comando.Parameters("@Ic_ExportacaoArquivoFiscal").Value = UsuarioBO.IcExportacaoArquivoFiscal
            Else
                Comando.Parameters("@Ic_ExportacaoArquivoFiscal").Value = Convert.DBNull
            End If

            If UsuarioBO.IcFolhaPagamentoA IsNot Nothing Then
                Comando.Parameters("@Ic_FolhaPagamento_A").Value = UsuarioBO.IcFolhaPagamentoA
            Else
                Comando.Parameters("@Ic_FolhaPagamento_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcFolhaPagamentoC IsNot Nothing Then
                Comando.Parameters("@Ic_FolhaPagamento_C").Value = UsuarioBO.IcFolhaPagamentoC
            Else
                Comando.Parameters("@Ic_FolhaPagamento_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcFolhaPagamentoE IsNot Nothing Then
                Comando.Parameters("@Ic_FolhaPagamento_E").Value = UsuarioBO.IcFolhaPagamentoE
            Else
                Comando.Parameters("@Ic_FolhaPagamento_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcFolhaPagamentoI IsNot Nothing Then
                Comando.Parameters("@Ic_FolhaPagamento_I").Value = UsuarioBO.IcFolhaPagamentoI
            Else
                Comando.Parameters("@Ic_FolhaPagamento_I").Value = Convert.DBNull
            End If

            ' GradeComissao sends only _A and _C, the same pair as ConciliacaoCartao above.
            If UsuarioBO.IcGradeComissaoA IsNot Nothing Then
                Comando.Parameters("@Ic_GradeComissao_A").Value = UsuarioBO.IcGradeComissaoA
            Else
                Comando.Parameters("@Ic_GradeComissao_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcGradeComissaoC IsNot Nothing Then
                Comando.Parameters("@Ic_GradeComissao_C").Value = UsuarioBO.IcGradeComissaoC
            Else
                Comando.Parameters("@Ic_GradeComissao_C").Value = Convert.DBNull
            End If

            ' Haver, Inadimplencia and the other single _C parameters in this area each stand
            ' alone. No other suffix of the same name is set.
            If UsuarioBO.IcHaverC IsNot Nothing Then
                Comando.Parameters("@Ic_Haver_C").Value = UsuarioBO.IcHaverC
            Else
                Comando.Parameters("@Ic_Haver_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcInadimplenciaC IsNot Nothing Then
                Comando.Parameters("@Ic_Inadimplencia_C").Value = UsuarioBO.IcInadimplenciaC
            Else
                Comando.Parameters("@Ic_Inadimplencia_C").Value = Convert.DBNull
            End If

            ' A single flag. Resultado at the end belongs to the name, and the separate
            ' @Ic_Resultado_C is filled later from IcResultadoC.
            If UsuarioBO.IcInformacoesGerenciaisEResultado IsNot Nothing Then
                Comando.Parameters("@Ic_InformacoesGerenciaisEResultado").Value = UsuarioBO.IcInformacoesGerenciaisEResultado
            Else
                Comando.Parameters("@Ic_InformacoesGerenciaisEResultado").Value = Convert.DBNull
            End If

            ' LancamentoPontoProgramaFidelidade is a full group of four, each parameter being
            ' @Ic_LancamentoPontoProgramaFidelidade_ plus the letter.
            If UsuarioBO.IcLancamentoPontoProgramaFidelidadeA IsNot Nothing Then
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_A").Value = UsuarioBO.IcLancamentoPontoProgramaFidelidadeA
            Else
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcLancamentoPontoProgramaFidelidadeC IsNot Nothing Then
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_C").Value = UsuarioBO.IcLancamentoPontoProgramaFidelidadeC
            Else
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcLancamentoPontoProgramaFidelidadeE IsNot Nothing Then
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_E").Value = UsuarioBO.IcLancamentoPontoProgramaFidelidadeE
            Else
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcLancamentoPontoProgramaFidelidadeI IsNot Nothing Then
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_I").Value = UsuarioBO.IcLancamentoPontoProgramaFidelidadeI
            Else
                Comando.Parameters("@Ic_LancamentoPontoProgramaFidelidade_I").Value = Convert.DBNull
            End If

            ' IcMovimentoCombustivelC gives the lone @Ic_MovimentoCombustivel_C, separate from
            ' FlPermitidoRelMovimentoDeCombustiveis.
            If UsuarioBO.IcMovimentoCombustivelC IsNot Nothing Then
                Comando.Parameters("@Ic_MovimentoCombustivel_C").Value = UsuarioBO.IcMovimentoCombustivelC
            Else
                Comando.Parameters("@Ic_MovimentoCombustivel_C").Value = Convert.DBNull
            End If

            ' NegociacaoPreco is a full group of four. IcPrecoC, below, is a separate lone _C
            ' name.
            If UsuarioBO.IcNegociacaoPrecoA IsNot Nothing Then
                Comando.Parameters("@Ic_NegociacaoPreco_A").Value = UsuarioBO.IcNegociacaoPrecoA
            Else
                Comando.Parameters("@Ic_NegociacaoPreco_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcNegociacaoPrecoC IsNot Nothing Then
                Comando.Parameters("@Ic_NegociacaoPreco_C").Value = UsuarioBO.IcNegociacaoPrecoC
            Else
                Comando.Parameters("@Ic_NegociacaoPreco_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcNegociacaoPrecoE IsNot Nothing Then
                Comando.Parameters("@Ic_NegociacaoPreco_E").Value = UsuarioBO.IcNegociacaoPrecoE
            Else
                Comando.Parameters("@Ic_NegociacaoPreco_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcNegociacaoPrecoI IsNot Nothing Then
                Comando.Parameters("@Ic_NegociacaoPreco_I").Value = UsuarioBO.IcNegociacaoPrecoI
            Else
                Comando.Parameters("@Ic_NegociacaoPreco_I").Value = Convert.DBNull
            End If

            ' Pagamento, Preco and Recebimento each send only _C and stand alone. Each is tested
            ' and filled without reference to the others.
            If UsuarioBO.IcPagamentoC IsNot Nothing Then
                Comando.Parameters("@Ic_Pagamento_C").Value = UsuarioBO.IcPagamentoC
            Else
                Comando.Parameters("@Ic_Pagamento_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcPrecoC IsNot Nothing Then
                Comando.Parameters("@Ic_Preco_C").Value = UsuarioBO.IcPrecoC
            Else
                Comando.Parameters("@Ic_Preco_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcRecebimentoC IsNot Nothing Then
                Comando.Parameters("@Ic_Recebimento_C").Value = UsuarioBO.IcRecebimentoC
            Else
                Comando.Parameters("@Ic_Recebimento_C").Value = Convert.DBNull
            End If

            ' Receita is a full group of four. Like every flag here, each member goes out
            ' unchanged when it is not Nothing.
            If UsuarioBO.IcReceitaA IsNot Nothing Then
                Comando.Parameters("@Ic_Receita_A").Value = UsuarioBO.IcReceitaA
            Else
                Comando.Parameters("@Ic_Receita_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcReceitaC IsNot Nothing Then
                Comando.Parameters("@Ic_Receita_C").Value = UsuarioBO.IcReceitaC
            Else
                Comando.Parameters("@Ic_Receita_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcReceitaE IsNot Nothing Then
                Comando.Parameters("@Ic_Receita_E").Value = UsuarioBO.IcReceitaE
            Else
                Comando.Parameters("@Ic_Receita_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcReceitaI IsNot Nothing Then
                Comando.Parameters("@Ic_Receita_I").Value = UsuarioBO.IcReceitaI
            Else
                Comando.Parameters("@Ic_Receita_I").Value = Convert.DBNull
            End If

            ' ResgateCheque is a full group of four spelled IcResgateCheque.
            If UsuarioBO.IcResgateChequeA IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateCheque_A").Value = UsuarioBO.IcResgateChequeA
            Else
                Comando.Parameters("@Ic_ResgateCheque_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateChequeC IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateCheque_C").Value = UsuarioBO.IcResgateChequeC
            Else
                Comando.Parameters("@Ic_ResgateCheque_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateChequeE IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateCheque_E").Value = UsuarioBO.IcResgateChequeE
            Else
                Comando.Parameters("@Ic_ResgateCheque_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResgateChequeI IsNot Nothing Then
                Comando.Parameters("@Ic_ResgateCheque_I").Value = UsuarioBO.IcResgateChequeI
            Else
                Comando.Parameters("@Ic_ResgateCheque_I").Value = Convert.DBNull
            End If

            If UsuarioBO.IcResultadoC IsNot Nothing Then
                Comando.Parameters("@Ic_Resultado_C").Value = UsuarioBO.IcResultadoC
            Else
                Comando.Parameters("@Ic_Resultado_C").Value = Convert.DBNull
            End If

            ' Saque is the last group with suffix letters in this method, a full set of four. The
            ' names after it carry no suffix.
            If UsuarioBO.IcSaqueA IsNot Nothing Then
                Comando.Parameters("@Ic_Saque_A").Value = UsuarioBO.IcSaqueA
            Else
                Comando.Parameters("@Ic_Saque_A").Value = Convert.DBNull
            End If

            If UsuarioBO.IcSaqueC IsNot Nothing Then
                Comando.Parameters("@Ic_Saque_C").Value = UsuarioBO.IcSaqueC
            Else
                Comando.Parameters("@Ic_Saque_C").Value = Convert.DBNull
            End If

            If UsuarioBO.IcSaqueE IsNot Nothing Then
                Comando.Parameters("@Ic_Saque_E").Value = UsuarioBO.IcSaqueE
            Else
                Comando.Parameters("@Ic_Saque_E").Value = Convert.DBNull
            End If

            If UsuarioBO.IcSaqueI IsNot Nothing Then
                Comando.Parameters("@Ic_Saque_I").Value = UsuarioBO.IcSaqueI
            Else
                Comando.Parameters("@Ic_Saque_I").Value = Convert.DBNull
            End If

            ' Same DBNull test as the other numeric fields. The day count is sent without a range
            ' check, so zero or a negative number goes to the server unchanged.
            If Not IsDBNull(UsuarioBO.QtMaximoDiasPermitidoGerarNfeDeNfce) Then
                ' Example: QtMaximoDiasPermitidoGerarNfeDeNfce = 5 sends 5 as
                ' @Qt_MaximoDiasPermitidoGerarNfeDeNfce, with one underscore after Qt and none
                ' anywhere else.
                Comando.Parameters("@Qt_MaximoDiasPermitidoGerarNfeDeNfce").Value = UsuarioBO.QtMaximoDiasPermitidoGerarNfeDeNfce
            Else
                Comando.Parameters("@Qt_MaximoDiasPermitidoGerarNfeDeNfce").Value = Convert.DBNull
            End If

            ' These four parameters carry the action in the name (Incluir, Alterar, Consultar,
            ' Excluir) instead of a suffix. They are still separate parameters, each with its own
            ' Nothing test.
            If UsuarioBO.IcIncluirFechamentoCartao IsNot Nothing Then
                ' The FechamentoCartao flags use the Ic_ naming of single flags, so
                ' IcIncluirFechamentoCartao gives @Ic_IncluirFechamentoCartao with no trailing
                ' suffix.
                Comando.Parameters("@Ic_IncluirFechamentoCartao").Value = UsuarioBO.IcIncluirFechamentoCartao
            Else
                Comando.Parameters("@Ic_IncluirFechamentoCartao").Value = Convert.DBNull
            End If

            If UsuarioBO.IcAlterarFechamentoCartao IsNot Nothing Then
                Comando.Parameters("@Ic_AlterarFechamentoCartao").Value = UsuarioBO.IcAlterarFechamentoCartao
            Else
                Comando.Parameters("@Ic_AlterarFechamentoCartao").Value = Convert.DBNull
            End If

            If UsuarioBO.IcConsultarFechamentoCartao IsNot Nothing Then
                Comando.Parameters("@Ic_ConsultarFechamentoCartao").Value = UsuarioBO.IcConsultarFechamentoCartao
            Else
                Comando.Parameters("@Ic_ConsultarFechamentoCartao").Value = Convert.DBNull
            End If

            If UsuarioBO.IcExcluirFechamentoCartao IsNot Nothing Then
                Comando.Parameters("@Ic_ExcluirFechamentoCartao").Value = UsuarioBO.IcExcluirFechamentoCartao
            Else
                Comando.Parameters("@Ic_ExcluirFechamentoCartao").Value = Convert.DBNull
            End If

            ' The NFC-e permissions are independent flags. None of them is checked against another
            ' before being sent.
            If UsuarioBO.IcExcluirItemDeNfce IsNot Nothing Then
                ' IcExcluirItemDeNfce, IcCancelarNfce and IcInutilizarNfce each fill one parameter
                ' of the same name, written after @Ic_.
                Comando.Parameters("@Ic_ExcluirItemDeNfce").Value = UsuarioBO.IcExcluirItemDeNfce
            Else
                Comando.Parameters("@Ic_ExcluirItemDeNfce").Value = Convert.DBNull
            End If

            If UsuarioBO.IcCancelarNfce IsNot Nothing Then
                Comando.Parameters("@Ic_CancelarNfce").Value = UsuarioBO.IcCancelarNfce
            Else
                Comando.Parameters("@Ic_CancelarNfce").Value = Convert.DBNull
            End If

            If UsuarioBO.IcInutilizarNfce IsNot Nothing Then
                Comando.Parameters("@Ic_InutilizarNfce").Value = UsuarioBO.IcInutilizarNfce
            Else
                Comando.Parameters("@Ic_InutilizarNfce").Value = Convert.DBNull
            End If

            ' This is the last parameter assigned. Any parameter on the command that is not set
            ' above keeps whatever value it already had.
            If UsuarioBO.IcPermitidoInformarDataAberturaCaixaNoGerencial IsNot Nothing Then
                ' After this assignment every parameter named in the method holds either its
                ' property's value or DBNull, and control goes straight on to ExecuteNonQuery.
                Comando.Parameters("@Ic_PermitidoInformarDataAberturaCaixaNoGerencial").Value = UsuarioBO.IcPermitidoInformarDataAberturaCaixaNoGerencial
            Else
                Comando.Parameters("@Ic_PermitidoInformarDataAberturaCaixaNoGerencial").Value = Convert.DBNull
            End If

        End With

        ' The statement runs only after every parameter has been assigned. Running it earlier
        ' would send the values the command already held for any parameter not yet set.
        Try
            ' The count of affected rows is not read. An update that matches no row therefore
            ' returns normally, and the caller cannot tell it apart from one that changed a row.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Only SqlException is wrapped. The new exception takes its message from
            ' Conversor.ParaString.MergeSqlEParametro for this command and keeps the original
            ' SqlException as its inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' Any other failure, such as one raised by the connection before the statement reaches
            ' the server, is rethrown as the same exception object, so its type is unchanged.
            Throw ex
        End Try

    End Sub

#End Region

End Class
