' Loads users from the database into a list of UsuarioBO objects, one object per result row, after
' the caller passes a permission check. Consultar gets a data-access object from FabricaDeDados
' and uses the connection held by BDados for the whole call. It asks _acessoPermitido("Consultar")
' for permission, then calls _consultar with the four optional filters; calling with no arguments
' passes 0, 0, "", 0. Every UsuarioBO built from a row receives that same BDados. Success returns
' the list, and failure reaches the caller only as an exception, after the Finally block has
' closed the connection and any reader.
Imports System.Data.Common
Imports Npgsql
Imports NpgsqlTypes

Partial Public Class UsuarioBP

    ''' <summary>
    ''' Consultar Usuário
    ''' </summary>
    ''' <returns>Lista com os usuário encontrados</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                   Optional ByVal CdUsuario As Integer = 0,
                                   Optional ByVal NmUsuario As String = "",
                                   Optional ByVal CdFuncionario As Integer = 0) As List(Of UsuarioBO)

        ' Reads users through the DAL made by FabricaDeDados and maps each row to a UsuarioBO.
        ' The steps run in a fixed order: open the connection, check the caller's "Consultar"
        ' permission, query, map the rows, then close the connection and the reader whatever
        ' happened.
        Dim FabricaDAL = FabricaDeDados.FabricarUsuarioDAL()
        ' R starts as Nothing because the Finally block also runs when the failure happens
        ' before _consultar returns. The Nothing test there depends on this starting value.
        Dim R As DbDataReader = Nothing
        ' Declared outside the Try so the Return at the end can reach it. The list starts empty
        ' and gains one entry per row read. When an exception leaves the Try, the Return is
        ' skipped and the partly filled list goes with it.
        Dim lista As New List(Of UsuarioBO)

        ' The Catch below only rethrows, so this Try exists for its Finally block, which gives
        ' success and each failure inside it one exit path. The two declarations above run before
        ' the connection is opened, so a failure there has nothing to close.
        Try
            ' The connection is opened inside the Try so that the Finally block closes it on
            ' every path. That includes the case where the permission check below refuses the
            ' caller and no reader was ever created.
            BDados.AbrirConexao()

            ' The permission check runs before any query is sent. A refused caller gets
            ' ErroGenericoException and no rows are read; the refusal is never turned into an
            ' empty list.
            If Not _acessoPermitido("Consultar") Then
                ' This message is the only detail the caller gets about the refusal. The exception
                ' passes through the Catch below as the same object, so its type is kept. The
                ' Finally block still closes the connection, and R is still Nothing at that point.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The four filters are handed over unchanged, with their defaults of 0 and an
            ' empty string. How those defaults narrow the result is decided inside _consultar,
            ' not here. For example, Consultar(CdUsuario:=5) passes 0, 5, "", 0.
            R = FabricaDAL._consultar(BDados, CdPessoaUsuaria, CdUsuario, NmUsuario, CdFuncionario)

            ' A query that matches no user leaves the loop at once, and the method returns an
            ' empty list, not Nothing.
            While R.Read
                ' Each UsuarioBO is built with the same BDados whose connection this method
                ' opens and then closes in the Finally block.
                Dim obj As New UsuarioBO(BDados)

                ' Every value is fetched by column name, so the reads do not have to follow
                ' the column order of the result. Each name must exist in the row returned by
                ' _consultar, or the read throws and the whole call fails. Adding a property
                ' here therefore also means adding the column to that query.
                With obj
                    ' Each read follows one pattern. A NULL column loads a neutral default: 0
                    ' for numbers and String.Empty for most flags. Otherwise the value is
                    ' assigned with an implicit run-time conversion. A value that cannot
                    ' convert to the property's type throws, and no user is returned at all.
                    If Not R("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = R("Cd_Funcionario") Else .CdFuncionario = 0
                    ' A NULL Cd_PessoaUsuaria loads as 0, the same value the CdPessoaUsuaria
                    ' filter takes by default. A caller cannot tell a NULL column from a stored 0
                    ' once the object is built.
                    If Not R("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = R("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    ' A NULL Cd_Usuario becomes 0, the same value the CdUsuario filter takes
                    ' by default. Once loaded, a 0 cannot be told apart from a stored 0 or a
                    ' NULL column.
                    If Not R("Cd_Usuario") Is DBNull.Value Then .CdUsuario = R("Cd_Usuario") Else .CdUsuario = 0
                    ' Loaded exactly as stored, without any transformation here; a NULL gives
                    ' String.Empty.
                    If Not R("Ds_CriptoSenha") Is DBNull.Value Then .DsCriptoSenha = R("Ds_CriptoSenha") Else .DsCriptoSenha = String.Empty
                    ' Fl_DescontoAbastecimento is the only flag named with Fl_ followed directly
                    ' by a word. The flags below use names such as FlCBancos_A, but the same NULL
                    ' rule applies: String.Empty.
                    If Not R("Fl_DescontoAbastecimento") Is DBNull.Value Then .FlDescontoAbastecimento = R("Fl_DescontoAbastecimento") Else .FlDescontoAbastecimento = String.Empty
                    ' From here the screen flags come in groups that share a stem and end in
                    ' _A, _C, _E and _I. Each flag maps to one column of the same stem, and a
                    ' NULL column loads as String.Empty. A NULL and an empty stored value
                    ' therefore look the same once loaded.
                    If Not R("FlCBancos_A") Is DBNull.Value Then .FlCBancosA = R("FlCBancos_A") Else .FlCBancosA = String.Empty
                    ' Column names differ in case within one group (FlCBancos_A above,
                    ' FlcBancos_C here). Keep each spelling exactly as written when editing
                    ' the query or this mapping.
                    If Not R("FlcBancos_C") Is DBNull.Value Then .FlcBancosC = R("FlcBancos_C") Else .FlcBancosC = String.Empty
                    ' Both FlcBancosC and FlcBancosE use a lower-case c, while FlCBancosA and
                    ' FlCBancosI use a capital C. Visual Basic ignores case in member names, so
                    ' the property spelling does not affect compilation. Only the column string
                    ' inside R(...) reaches the reader.
                    If Not R("FlcBancos_E") Is DBNull.Value Then .FlcBancosE = R("FlcBancos_E") Else .FlcBancosE = String.Empty
                    ' As with every read in this block, R("FlCBancos_I") is evaluated twice: once
                    ' for the DBNull test and once for the value. Both calls read the current row,
                    ' so the test and the value agree.
                    If Not R("FlCBancos_I") Is DBNull.Value Then .FlCBancosI = R("FlCBancos_I") Else .FlCBancosI = String.Empty
                    ' FlCBicos is a complete group read in the order A, C, E, I. For example, with
                    ' FlCBicos_A stored and FlCBicos_C NULL, FlCBicosA gets the stored value and
                    ' FlCBicosC gets String.Empty. Each column is tested on its own.
                    If Not R("FlCBicos_A") Is DBNull.Value Then .FlCBicosA = R("FlCBicos_A") Else .FlCBicosA = String.Empty
                    If Not R("FlCBicos_C") Is DBNull.Value Then .FlCBicosC = R("FlCBicos_C") Else .FlCBicosC = String.Empty
                    If Not R("FlCBicos_E") Is DBNull.Value Then .FlCBicosE = R("FlCBicos_E") Else .FlCBicosE = String.Empty
                    If Not R("FlCBicos_I") Is DBNull.Value Then .FlCBicosI = R("FlCBicos_I") Else .FlCBicosI = String.Empty
                    ' The FlcCarCob group keeps the lower-case c in both the column and the
                    ' property name for all four suffixes.
                    If Not R("FlcCarCob_A") Is DBNull.Value Then .FlcCarCobA = R("FlcCarCob_A") Else .FlcCarCobA = String.Empty
                    If Not R("FlcCarCob_C") Is DBNull.Value Then .FlcCarCobC = R("FlcCarCob_C") Else .FlcCarCobC = String.Empty
                    If Not R("FlcCarCob_E") Is DBNull.Value Then .FlcCarCobE = R("FlcCarCob_E") Else .FlcCarCobE = String.Empty
                    If Not R("FlcCarCob_I") Is DBNull.Value Then .FlcCarCobI = R("FlcCarCob_I") Else .FlcCarCobI = String.Empty
                    ' Nothing here checks one flag of a group against another. Any mix of stored
                    ' and NULL values across FlCCartao_A, _C, _E and _I loads exactly as found.
                    If Not R("FlCCartao_A") Is DBNull.Value Then .FlCCartaoA = R("FlCCartao_A") Else .FlCCartaoA = String.Empty
                    If Not R("FlCCartao_C") Is DBNull.Value Then .FlCCartaoC = R("FlCCartao_C") Else .FlCCartaoC = String.Empty
                    If Not R("FlCCartao_E") Is DBNull.Value Then .FlCCartaoE = R("FlCCartao_E") Else .FlCCartaoE = String.Empty
                    If Not R("FlCCartao_I") Is DBNull.Value Then .FlCCartaoI = R("FlCCartao_I") Else .FlCCartaoI = String.Empty
                    ' FlCCliente is a full group of four. The longer names that follow start with
                    ' the same FlCCliente or FlcCliente stem, but each is a separate column, not a
                    ' member of this group.
                    If Not R("FlCCliente_A") Is DBNull.Value Then .FlCClienteA = R("FlCCliente_A") Else .FlCClienteA = String.Empty
                    If Not R("FlCCliente_C") Is DBNull.Value Then .FlCClienteC = R("FlCCliente_C") Else .FlCClienteC = String.Empty
                    If Not R("FlCCliente_E") Is DBNull.Value Then .FlCClienteE = R("FlCCliente_E") Else .FlCClienteE = String.Empty
                    If Not R("FlCCliente_I") Is DBNull.Value Then .FlCClienteI = R("FlCCliente_I") Else .FlCClienteI = String.Empty
                    ' Some stems have only the _I flag, with no _A, _C or _E column to read.
                    If Not R("FlcClienteCobBloq_I") Is DBNull.Value Then .FlcClienteCobBloqI = R("FlcClienteCobBloq_I") Else .FlcClienteCobBloqI = String.Empty
                    ' FlcClienteCom_I, like FlcClienteCobBloq_I above, uses a lower-case c and has
                    ' only the _I column.
                    If Not R("FlcClienteCom_I") Is DBNull.Value Then .FlcClienteComI = R("FlcClienteCom_I") Else .FlcClienteComI = String.Empty
                    ' FlCClienteCred_I goes back to a capital C. Only the _I column exists for
                    ' this stem, and a NULL loads as String.Empty.
                    If Not R("FlCClienteCred_I") Is DBNull.Value Then .FlCClienteCredI = R("FlCClienteCred_I") Else .FlCClienteCredI = String.Empty
                    ' Another stem that has only an _I column. It is mapped by its full name and
                    ' does not depend on the FlCCliente group above.
                    If Not R("FlCClienteLibCredito_I") Is DBNull.Value Then .FlCClienteLibCreditoI = R("FlCClienteLibCredito_I") Else .FlCClienteLibCreditoI = String.Empty
                    ' The longest name in the FlCCliente family. Like its neighbours it is a
                    ' single _I flag, so a query change that drops it breaks the whole call rather
                    ' than just this field.
                    If Not R("FlCClienteLibVendaCupomAssinado_I") Is DBNull.Value Then .FlCClienteLibVendaCupomAssinadoI = R("FlCClienteLibVendaCupomAssinado_I") Else .FlCClienteLibVendaCupomAssinadoI = String.Empty
                    ' FlCConBan is a full group of four, read in the order A, C, E, I.
                    If Not R("FlCConBan_A") Is DBNull.Value Then .FlCConBanA = R("FlCConBan_A") Else .FlCConBanA = String.Empty
                    If Not R("FlCConBan_C") Is DBNull.Value Then .FlCConBanC = R("FlCConBan_C") Else .FlCConBanC = String.Empty
                    If Not R("FlCConBan_E") Is DBNull.Value Then .FlCConBanE = R("FlCConBan_E") Else .FlCConBanE = String.Empty
                    If Not R("FlCConBan_I") Is DBNull.Value Then .FlCConBanI = R("FlCConBan_I") Else .FlCConBanI = String.Empty
                    ' The _U flags, such as this one, FlEFaturamento_U and
                    ' FlmCaixaConferencia_U, stand alone rather than as part of a four-suffix
                    ' group.
                    If Not R("FlcCondEspecialPreco_U") Is DBNull.Value Then .FlcCondEspecialPrecoU = R("FlcCondEspecialPreco_U") Else .FlcCondEspecialPrecoU = String.Empty
                    ' FlCFornecedor is a full group of four. Adding a fifth suffix would need a
                    ' new column in the result of _consultar and a matching line here.
                    If Not R("FlCFornecedor_A") Is DBNull.Value Then .FlCFornecedorA = R("FlCFornecedor_A") Else .FlCFornecedorA = String.Empty
                    If Not R("FlCFornecedor_C") Is DBNull.Value Then .FlCFornecedorC = R("FlCFornecedor_C") Else .FlCFornecedorC = String.Empty
                    If Not R("FlCFornecedor_E") Is DBNull.Value Then .FlCFornecedorE = R("FlCFornecedor_E") Else .FlCFornecedorE = String.Empty
                    If Not R("FlCFornecedor_I") Is DBNull.Value Then .FlCFornecedorI = R("FlCFornecedor_I") Else .FlCFornecedorI = String.Empty
                    ' The FlCFuncionario flags do not depend on the CdFuncionario value loaded at
                    ' the top. A user with CdFuncionario 0 can still have all four of these
                    ' filled.
                    If Not R("FlCFuncionario_A") Is DBNull.Value Then .FlCFuncionarioA = R("FlCFuncionario_A") Else .FlCFuncionarioA = String.Empty
                    If Not R("FlCFuncionario_C") Is DBNull.Value Then .FlCFuncionarioC = R("FlCFuncionario_C") Else .FlCFuncionarioC = String.Empty
                    If Not R("FlCFuncionario_E") Is DBNull.Value Then .FlCFuncionarioE = R("FlCFuncionario_E") Else .FlCFuncionarioE = String.Empty
                    If Not R("FlCFuncionario_I") Is DBNull.Value Then .FlCFuncionarioI = R("FlCFuncionario_I") Else .FlCFuncionarioI = String.Empty
                    ' A single _I flag placed between the FlCFuncionario and FlCPonVen groups. The
                    ' blank lines after it do not change how columns are read.
                    If Not R("FlCLiberarLimiteCreditoAcimaValorPadrao_I") Is DBNull.Value Then .FlCLiberarLimiteCreditoAcimaValorPadraoI = R("FlCLiberarLimiteCreditoAcimaValorPadrao_I") Else .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty


                    ' FlCPonVen is a full group of four. Reading stays on the same row, because
                    ' R.Read is not called again until the With block ends and the object has been
                    ' added.
                    If Not R("FlCPonVen_A") Is DBNull.Value Then .FlCPonVenA = R("FlCPonVen_A") Else .FlCPonVenA = String.Empty
                    If Not R("FlCPonVen_C") Is DBNull.Value Then .FlCPonVenC = R("FlCPonVen_C") Else .FlCPonVenC = String.Empty
                    If Not R("FlCPonVen_E") Is DBNull.Value Then .FlCPonVenE = R("FlCPonVen_E") Else .FlCPonVenE = String.Empty
                    If Not R("FlCPonVen_I") Is DBNull.Value Then .FlCPonVenI = R("FlCPonVen_I") Else .FlCPonVenI = String.Empty
                    ' FlCProdutos is a full group of four; each NULL loads as String.Empty.
                    If Not R("FlCProdutos_A") Is DBNull.Value Then .FlCProdutosA = R("FlCProdutos_A") Else .FlCProdutosA = String.Empty
                    If Not R("FlCProdutos_C") Is DBNull.Value Then .FlCProdutosC = R("FlCProdutos_C") Else .FlCProdutosC = String.Empty
                    If Not R("FlCProdutos_E") Is DBNull.Value Then .FlCProdutosE = R("FlCProdutos_E") Else .FlCProdutosE = String.Empty
                    If Not R("FlCProdutos_I") Is DBNull.Value Then .FlCProdutosI = R("FlCProdutos_I") Else .FlCProdutosI = String.Empty
                    If Not R("FlCSecoes_A") Is DBNull.Value Then .FlCSecoesA = R("FlCSecoes_A") Else .FlCSecoesA = String.Empty
                    If Not R("FlCSecoes_C") Is DBNull.Value Then .FlCSecoesC = R("FlCSecoes_C") Else .FlCSecoesC = String.Empty
                    If Not R("FlCSecoes_E") Is DBNull.Value Then .FlCSecoesE = R("FlCSecoes_E") Else .FlCSecoesE = String.Empty
                    If Not R("FlCSecoes_I") Is DBNull.Value Then .FlCSecoesI = R("FlCSecoes_I") Else .FlCSecoesI = String.Empty
                    ' The FlCUsuarios flags load like any other group. This method's own access
                    ' check runs through _acessoPermitido before the query, so the values loaded
                    ' here play no part in it.
                    If Not R("FlCUsuarios_A") Is DBNull.Value Then .FlCUsuariosA = R("FlCUsuarios_A") Else .FlCUsuariosA = String.Empty
                    If Not R("FlCUsuarios_C") Is DBNull.Value Then .FlCUsuariosC = R("FlCUsuarios_C") Else .FlCUsuariosC = String.Empty
                    If Not R("FlCUsuarios_E") Is DBNull.Value Then .FlCUsuariosE = R("FlCUsuarios_E") Else .FlCUsuariosE = String.Empty
                    If Not R("FlCUsuarios_I") Is DBNull.Value Then .FlCUsuariosI = R("FlCUsuarios_I") Else .FlCUsuariosI = String.Empty
                    ' FlCVeiculos is the last of the FlC groups. The names that follow switch to
                    ' other prefixes, such as FlE, FlM and FlP.
                    If Not R("FlCVeiculos_A") Is DBNull.Value Then .FlCVeiculosA = R("FlCVeiculos_A") Else .FlCVeiculosA = String.Empty
                    If Not R("FlCVeiculos_C") Is DBNull.Value Then .FlCVeiculosC = R("FlCVeiculos_C") Else .FlCVeiculosC = String.Empty
                    If Not R("FlCVeiculos_E") Is DBNull.Value Then .FlCVeiculosE = R("FlCVeiculos_E") Else .FlCVeiculosE = String.Empty
                    If Not R("FlCVeiculos_I") Is DBNull.Value Then .FlCVeiculosI = R("FlCVeiculos_I") Else .FlCVeiculosI = String.Empty
                    ' FlEFaturamento_U exists only with the _U suffix, so there is no
                    ' FlEFaturamento group of four to read.
                    If Not R("FlEFaturamento_U") Is DBNull.Value Then .FlEFaturamentoU = R("FlEFaturamento_U") Else .FlEFaturamentoU = String.Empty
                    ' FlEFecDiario is the only four-suffix group under the FlE prefix. Its NULLs
                    ' load as String.Empty.
                    If Not R("FlEFecDiario_A") Is DBNull.Value Then .FlEFecDiarioA = R("FlEFecDiario_A") Else .FlEFecDiarioA = String.Empty
                    If Not R("FlEFecDiario_C") Is DBNull.Value Then .FlEFecDiarioC = R("FlEFecDiario_C") Else .FlEFecDiarioC = String.Empty
                    If Not R("FlEFecDiario_E") Is DBNull.Value Then .FlEFecDiarioE = R("FlEFecDiario_E") Else .FlEFecDiarioE = String.Empty
                    If Not R("FlEFecDiario_I") Is DBNull.Value Then .FlEFecDiarioI = R("FlEFecDiario_I") Else .FlEFecDiarioI = String.Empty
                    ' FlmCaixaConferencia_U uses a lower-case m in both names. Like the other _U
                    ' flags, it stands alone.
                    If Not R("FlmCaixaConferencia_U") Is DBNull.Value Then .FlmCaixaConferenciaU = R("FlmCaixaConferencia_U") Else .FlmCaixaConferenciaU = String.Empty
                    ' The FlM groups start here. Each keeps the rule that NULL loads as
                    ' String.Empty, except FlMPermitidoAfericoes further down.
                    If Not R("FlMCobrancas_A") Is DBNull.Value Then .FlMCobrancasA = R("FlMCobrancas_A") Else .FlMCobrancasA = String.Empty
                    If Not R("FlMCobrancas_C") Is DBNull.Value Then .FlMCobrancasC = R("FlMCobrancas_C") Else .FlMCobrancasC = String.Empty
                    If Not R("FlMCobrancas_E") Is DBNull.Value Then .FlMCobrancasE = R("FlMCobrancas_E") Else .FlMCobrancasE = String.Empty
                    If Not R("FlMCobrancas_I") Is DBNull.Value Then .FlMCobrancasI = R("FlMCobrancas_I") Else .FlMCobrancasI = String.Empty
                    ' FlMColetaDeSangria is a full group of four. It is separate from the
                    ' FlMConferenciaDeColetaDeSangria group a few lines below, even though both
                    ' names contain ColetaDeSangria.
                    If Not R("FlMColetaDeSangria_A") Is DBNull.Value Then .FlMColetaDeSangriaA = R("FlMColetaDeSangria_A") Else .FlMColetaDeSangriaA = String.Empty
                    If Not R("FlMColetaDeSangria_C") Is DBNull.Value Then .FlMColetaDeSangriaC = R("FlMColetaDeSangria_C") Else .FlMColetaDeSangriaC = String.Empty
                    If Not R("FlMColetaDeSangria_E") Is DBNull.Value Then .FlMColetaDeSangriaE = R("FlMColetaDeSangria_E") Else .FlMColetaDeSangriaE = String.Empty
                    If Not R("FlMColetaDeSangria_I") Is DBNull.Value Then .FlMColetaDeSangriaI = R("FlMColetaDeSangria_I") Else .FlMColetaDeSangriaI = String.Empty
                    If Not R("FlMConCor_A") Is DBNull.Value Then .FlMConCorA = R("FlMConCor_A") Else .FlMConCorA = String.Empty
                    If Not R("FlMConCor_C") Is DBNull.Value Then .FlMConCorC = R("FlMConCor_C") Else .FlMConCorC = String.Empty
                    If Not R("FlMConCor_E") Is DBNull.Value Then .FlMConCorE = R("FlMConCor_E") Else .FlMConCorE = String.Empty
                    If Not R("FlMConCor_I") Is DBNull.Value Then .FlMConCorI = R("FlMConCor_I") Else .FlMConCorI = String.Empty
                    ' FlMConferenciaDeColetaDeSangria is a full group of four. Its columns are
                    ' independent of the FlMColetaDeSangria flags above.
                    If Not R("FlMConferenciaDeColetaDeSangria_A") Is DBNull.Value Then .FlMConferenciaDeColetaDeSangriaA = R("FlMConferenciaDeColetaDeSangria_A") Else .FlMConferenciaDeColetaDeSangriaA = String.Empty
                    If Not R("FlMConferenciaDeColetaDeSangria_C") Is DBNull.Value Then .FlMConferenciaDeColetaDeSangriaC = R("FlMConferenciaDeColetaDeSangria_C") Else .FlMConferenciaDeColetaDeSangriaC = String.Empty
                    If Not R("FlMConferenciaDeColetaDeSangria_E") Is DBNull.Value Then .FlMConferenciaDeColetaDeSangriaE = R("FlMConferenciaDeColetaDeSangria_E") Else .FlMConferenciaDeColetaDeSangriaE = String.Empty
                    If Not R("FlMConferenciaDeColetaDeSangria_I") Is DBNull.Value Then .FlMConferenciaDeColetaDeSangriaI = R("FlMConferenciaDeColetaDeSangria_I") Else .FlMConferenciaDeColetaDeSangriaI = String.Empty
                    ' FlMConPag is a full group of four. It is a different stem from
                    ' FlMContasAPagar, which follows.
                    If Not R("FlMConPag_A") Is DBNull.Value Then .FlMConPagA = R("FlMConPag_A") Else .FlMConPagA = String.Empty
                    If Not R("FlMConPag_C") Is DBNull.Value Then .FlMConPagC = R("FlMConPag_C") Else .FlMConPagC = String.Empty
                    If Not R("FlMConPag_E") Is DBNull.Value Then .FlMConPagE = R("FlMConPag_E") Else .FlMConPagE = String.Empty
                    If Not R("FlMConPag_I") Is DBNull.Value Then .FlMConPagI = R("FlMConPag_I") Else .FlMConPagI = String.Empty
                    ' FlMContasAPagar is a full group of four; each NULL loads as String.Empty.
                    If Not R("FlMContasAPagar_A") Is DBNull.Value Then .FlMContasAPagarA = R("FlMContasAPagar_A") Else .FlMContasAPagarA = String.Empty
                    If Not R("FlMContasAPagar_C") Is DBNull.Value Then .FlMContasAPagarC = R("FlMContasAPagar_C") Else .FlMContasAPagarC = String.Empty
                    If Not R("FlMContasAPagar_E") Is DBNull.Value Then .FlMContasAPagarE = R("FlMContasAPagar_E") Else .FlMContasAPagarE = String.Empty
                    If Not R("FlMContasAPagar_I") Is DBNull.Value Then .FlMContasAPagarI = R("FlMContasAPagar_I") Else .FlMContasAPagarI = String.Empty
                    ' FlMContasReceberLibJuros_I stands alone between the FlMContasAPagar and
                    ' FlMCupomFiscal groups.
                    If Not R("FlMContasReceberLibJuros_I") Is DBNull.Value Then .FlMContasReceberLibJurosI = R("FlMContasReceberLibJuros_I") Else .FlMContasReceberLibJurosI = String.Empty
                    ' FlMCupomFiscal is a full group of four.
                    If Not R("FlMCupomFiscal_A") Is DBNull.Value Then .FlMCupomFiscalA = R("FlMCupomFiscal_A") Else .FlMCupomFiscalA = String.Empty
                    If Not R("FlMCupomFiscal_C") Is DBNull.Value Then .FlMCupomFiscalC = R("FlMCupomFiscal_C") Else .FlMCupomFiscalC = String.Empty
                    If Not R("FlMCupomFiscal_E") Is DBNull.Value Then .FlMCupomFiscalE = R("FlMCupomFiscal_E") Else .FlMCupomFiscalE = String.Empty
                    If Not R("FlMCupomFiscal_I") Is DBNull.Value Then .FlMCupomFiscalI = R("FlMCupomFiscal_I") Else .FlMCupomFiscalI = String.Empty
                    ' FlMDespesas is a full group of four. It is unrelated to the
                    ' FlPermitidoRelDespesas report flag loaded later.
                    If Not R("FlMDespesas_A") Is DBNull.Value Then .FlMDespesasA = R("FlMDespesas_A") Else .FlMDespesasA = String.Empty
                    If Not R("FlMDespesas_C") Is DBNull.Value Then .FlMDespesasC = R("FlMDespesas_C") Else .FlMDespesasC = String.Empty
                    If Not R("FlMDespesas_E") Is DBNull.Value Then .FlMDespesasE = R("FlMDespesas_E") Else .FlMDespesasE = String.Empty
                    If Not R("FlMDespesas_I") Is DBNull.Value Then .FlMDespesasI = R("FlMDespesas_I") Else .FlMDespesasI = String.Empty
                    ' FlMEmprestimo is a full group of four.
                    If Not R("FlMEmprestimo_A") Is DBNull.Value Then .FlMEmprestimoA = R("FlMEmprestimo_A") Else .FlMEmprestimoA = String.Empty
                    If Not R("FlMEmprestimo_C") Is DBNull.Value Then .FlMEmprestimoC = R("FlMEmprestimo_C") Else .FlMEmprestimoC = String.Empty
                    If Not R("FlMEmprestimo_E") Is DBNull.Value Then .FlMEmprestimoE = R("FlMEmprestimo_E") Else .FlMEmprestimoE = String.Empty
                    If Not R("FlMEmprestimo_I") Is DBNull.Value Then .FlMEmprestimoI = R("FlMEmprestimo_I") Else .FlMEmprestimoI = String.Empty
                    ' FlMFecCai is a full group of four. It is separate from FlEFecDiario under
                    ' the FlE prefix.
                    If Not R("FlMFecCai_A") Is DBNull.Value Then .FlMFecCaiA = R("FlMFecCai_A") Else .FlMFecCaiA = String.Empty
                    If Not R("FlMFecCai_C") Is DBNull.Value Then .FlMFecCaiC = R("FlMFecCai_C") Else .FlMFecCaiC = String.Empty
                    If Not R("FlMFecCai_E") Is DBNull.Value Then .FlMFecCaiE = R("FlMFecCai_E") Else .FlMFecCaiE = String.Empty
                    If Not R("FlMFecCai_I") Is DBNull.Value Then .FlMFecCaiI = R("FlMFecCai_I") Else .FlMFecCaiI = String.Empty
                    ' FlMInventarioDeEstoque is a full group of four. It is separate from
                    ' Ic_PermitidoVisualizarEstoqueNoInventario and Ic_Estoque_C, loaded further
                    ' down.
                    If Not R("FlMInventarioDeEstoque_A") Is DBNull.Value Then .FlMInventarioDeEstoqueA = R("FlMInventarioDeEstoque_A") Else .FlMInventarioDeEstoqueA = String.Empty
                    If Not R("FlMInventarioDeEstoque_C") Is DBNull.Value Then .FlMInventarioDeEstoqueC = R("FlMInventarioDeEstoque_C") Else .FlMInventarioDeEstoqueC = String.Empty
                    If Not R("FlMInventarioDeEstoque_E") Is DBNull.Value Then .FlMInventarioDeEstoqueE = R("FlMInventarioDeEstoque_E") Else .FlMInventarioDeEstoqueE = String.Empty
                    If Not R("FlMInventarioDeEstoque_I") Is DBNull.Value Then .FlMInventarioDeEstoqueI = R("FlMInventarioDeEstoque_I") Else .FlMInventarioDeEstoqueI = String.Empty
                    ' FlMLanBan is a full group of four; each NULL loads as String.Empty.
                    If Not R("FlMLanBan_A") Is DBNull.Value Then .FlMLanBanA = R("FlMLanBan_A") Else .FlMLanBanA = String.Empty
                    If Not R("FlMLanBan_C") Is DBNull.Value Then .FlMLanBanC = R("FlMLanBan_C") Else .FlMLanBanC = String.Empty
                    If Not R("FlMLanBan_E") Is DBNull.Value Then .FlMLanBanE = R("FlMLanBan_E") Else .FlMLanBanE = String.Empty
                    If Not R("FlMLanBan_I") Is DBNull.Value Then .FlMLanBanI = R("FlMLanBan_I") Else .FlMLanBanI = String.Empty
                    ' This flag has no suffix, unlike the grouped flags around it.
                    If Not R("FlMLiberarChequeRestricao") Is DBNull.Value Then .FlMLiberarChequeRestricao = R("FlMLiberarChequeRestricao") Else .FlMLiberarChequeRestricao = String.Empty
                    ' FlMNotaEntrada and FlMNotaSaida are two separate groups of four with
                    ' parallel names. A change to one does not carry over to the other.
                    If Not R("FlMNotaEntrada_A") Is DBNull.Value Then .FlMNotaEntradaA = R("FlMNotaEntrada_A") Else .FlMNotaEntradaA = String.Empty
                    If Not R("FlMNotaEntrada_C") Is DBNull.Value Then .FlMNotaEntradaC = R("FlMNotaEntrada_C") Else .FlMNotaEntradaC = String.Empty
                    If Not R("FlMNotaEntrada_E") Is DBNull.Value Then .FlMNotaEntradaE = R("FlMNotaEntrada_E") Else .FlMNotaEntradaE = String.Empty
                    If Not R("FlMNotaEntrada_I") Is DBNull.Value Then .FlMNotaEntradaI = R("FlMNotaEntrada_I") Else .FlMNotaEntradaI = String.Empty
                    ' FlMNotaSaida is read with the same four suffixes as FlMNotaEntrada above.
                    If Not R("FlMNotaSaida_A") Is DBNull.Value Then .FlMNotaSaidaA = R("FlMNotaSaida_A") Else .FlMNotaSaidaA = String.Empty
                    If Not R("FlMNotaSaida_C") Is DBNull.Value Then .FlMNotaSaidaC = R("FlMNotaSaida_C") Else .FlMNotaSaidaC = String.Empty
                    If Not R("FlMNotaSaida_E") Is DBNull.Value Then .FlMNotaSaidaE = R("FlMNotaSaida_E") Else .FlMNotaSaidaE = String.Empty
                    If Not R("FlMNotaSaida_I") Is DBNull.Value Then .FlMNotaSaidaI = R("FlMNotaSaida_I") Else .FlMNotaSaidaI = String.Empty
                    ' The property name drops the underscore from the column name, so FlMOS_A maps
                    ' to FlMOSA, FlMOS_C to FlMOSC, and so on.
                    If Not R("FlMOS_A") Is DBNull.Value Then .FlMOSA = R("FlMOS_A") Else .FlMOSA = String.Empty
                    If Not R("FlMOS_C") Is DBNull.Value Then .FlMOSC = R("FlMOS_C") Else .FlMOSC = String.Empty
                    If Not R("FlMOS_E") Is DBNull.Value Then .FlMOSE = R("FlMOS_E") Else .FlMOSE = String.Empty
                    If Not R("FlMOS_I") Is DBNull.Value Then .FlMOSI = R("FlMOS_I") Else .FlMOSI = String.Empty
                    ' FlMPagamentos_I has only the _I column. It is separate from Ic_Pagamento_C,
                    ' which is loaded later.
                    If Not R("FlMPagamentos_I") Is DBNull.Value Then .FlMPagamentosI = R("FlMPagamentos_I") Else .FlMPagamentosI = String.Empty
                    ' Unlike almost all flags here, a NULL loads as "0", not as an empty
                    ' string. A test for String.Empty will not find an unset value in this
                    ' field.
                    If Not R("FlMPermitidoAfericoes") Is DBNull.Value Then .FlMPermitidoAfericoes = R("FlMPermitidoAfericoes") Else .FlMPermitidoAfericoes = "0"
                    ' FlMPosFin_I is another single _I flag. After the FlMPermitidoAfericoes case
                    ' above, the NULL default is back to String.Empty.
                    If Not R("FlMPosFin_I") Is DBNull.Value Then .FlMPosFinI = R("FlMPosFin_I") Else .FlMPosFinI = String.Empty
                    ' FlMTraEst is the last FlM group of four before the report flags.
                    If Not R("FlMTraEst_A") Is DBNull.Value Then .FlMTraEstA = R("FlMTraEst_A") Else .FlMTraEstA = String.Empty
                    If Not R("FlMTraEst_C") Is DBNull.Value Then .FlMTraEstC = R("FlMTraEst_C") Else .FlMTraEstC = String.Empty
                    If Not R("FlMTraEst_E") Is DBNull.Value Then .FlMTraEstE = R("FlMTraEst_E") Else .FlMTraEstE = String.Empty
                    If Not R("FlMTraEst_I") Is DBNull.Value Then .FlMTraEstI = R("FlMTraEst_I") Else .FlMTraEstI = String.Empty
                    ' Report permissions are single flags named FlPermitidoRel..., with no
                    ' suffix. Each NULL loads as String.Empty.
                    If Not R("FlPermitidoRelAbastecimentos") Is DBNull.Value Then .FlPermitidoRelAbastecimentos = R("FlPermitidoRelAbastecimentos") Else .FlPermitidoRelAbastecimentos = String.Empty
                    ' Not the same column as FlMPermitidoAfericoes above, and the two have
                    ' different NULL defaults: String.Empty here, "0" there. The report flags
                    ' appear in alphabetical order of name. Since every read is by name, that
                    ' order has no effect.
                    If Not R("FlPermitidoRelAfericoes") Is DBNull.Value Then .FlPermitidoRelAfericoes = R("FlPermitidoRelAfericoes") Else .FlPermitidoRelAfericoes = String.Empty
                    If Not R("FlPermitidoRelCaixaGeral") Is DBNull.Value Then .FlPermitidoRelCaixaGeral = R("FlPermitidoRelCaixaGeral") Else .FlPermitidoRelCaixaGeral = String.Empty
                    If Not R("FlPermitidoRelCaixasVendasRecebimentos") Is DBNull.Value Then .FlPermitidoRelCaixasVendasRecebimentos = R("FlPermitidoRelCaixasVendasRecebimentos") Else .FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                    If Not R("FlPermitidoRelCapitalDeGiro") Is DBNull.Value Then .FlPermitidoRelCapitalDeGiro = R("FlPermitidoRelCapitalDeGiro") Else .FlPermitidoRelCapitalDeGiro = String.Empty
                    If Not R("FlPermitidoRelCheques") Is DBNull.Value Then .FlPermitidoRelCheques = R("FlPermitidoRelCheques") Else .FlPermitidoRelCheques = String.Empty
                    If Not R("FlPermitidoRelClientes") Is DBNull.Value Then .FlPermitidoRelClientes = R("FlPermitidoRelClientes") Else .FlPermitidoRelClientes = String.Empty
                    If Not R("FlPermitidoRelCompras") Is DBNull.Value Then .FlPermitidoRelCompras = R("FlPermitidoRelCompras") Else .FlPermitidoRelCompras = String.Empty
                    If Not R("FlPermitidoRelConciliacaoDosTanques") Is DBNull.Value Then .FlPermitidoRelConciliacaoDosTanques = R("FlPermitidoRelConciliacaoDosTanques") Else .FlPermitidoRelConciliacaoDosTanques = String.Empty
                    If Not R("FlPermitidoRelContasAPagar") Is DBNull.Value Then .FlPermitidoRelContasAPagar = R("FlPermitidoRelContasAPagar") Else .FlPermitidoRelContasAPagar = String.Empty
                    If Not R("FlPermitidoRelContasAReceber") Is DBNull.Value Then .FlPermitidoRelContasAReceber = R("FlPermitidoRelContasAReceber") Else .FlPermitidoRelContasAReceber = String.Empty
                    ' The lower-case e in Deentradas appears in both the column and the property.
                    ' Visual Basic would accept either case in the property name, but the column
                    ' string is passed to the reader as written.
                    If Not R("FlPermitidoRelControleDeentradas") Is DBNull.Value Then .FlPermitidoRelControleDeentradas = R("FlPermitidoRelControleDeentradas") Else .FlPermitidoRelControleDeentradas = String.Empty
                    If Not R("FlPermitidoRelCuponsFiscais") Is DBNull.Value Then .FlPermitidoRelCuponsFiscais = R("FlPermitidoRelCuponsFiscais") Else .FlPermitidoRelCuponsFiscais = String.Empty
                    If Not R("FlPermitidoRelDespesas") Is DBNull.Value Then .FlPermitidoRelDespesas = R("FlPermitidoRelDespesas") Else .FlPermitidoRelDespesas = String.Empty
                    If Not R("FlPermitidoRelEstoque") Is DBNull.Value Then .FlPermitidoRelEstoque = R("FlPermitidoRelEstoque") Else .FlPermitidoRelEstoque = String.Empty
                    If Not R("FlPermitidoRelEstoqueDeCombustiveis") Is DBNull.Value Then .FlPermitidoRelEstoqueDeCombustiveis = R("FlPermitidoRelEstoqueDeCombustiveis") Else .FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                    If Not R("FlPermitidoRelFaturamento") Is DBNull.Value Then .FlPermitidoRelFaturamento = R("FlPermitidoRelFaturamento") Else .FlPermitidoRelFaturamento = String.Empty
                    If Not R("FlPermitidoRelHistoricoPrecosCombustiveis") Is DBNull.Value Then .FlPermitidoRelHistoricoPrecosCombustiveis = R("FlPermitidoRelHistoricoPrecosCombustiveis") Else .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                    If Not R("FlPermitidoRelInadimplencia") Is DBNull.Value Then .FlPermitidoRelInadimplencia = R("FlPermitidoRelInadimplencia") Else .FlPermitidoRelInadimplencia = String.Empty
                    ' FlPermitidoRelLMC is mapped by its exact name, with the letters kept as they
                    ' stand.
                    If Not R("FlPermitidoRelLMC") Is DBNull.Value Then .FlPermitidoRelLMC = R("FlPermitidoRelLMC") Else .FlPermitidoRelLMC = String.Empty
                    If Not R("FlPermitidoRelMovimentoDeCombustiveis") Is DBNull.Value Then .FlPermitidoRelMovimentoDeCombustiveis = R("FlPermitidoRelMovimentoDeCombustiveis") Else .FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                    If Not R("FlPermitidoRelNotasDeEntrada") Is DBNull.Value Then .FlPermitidoRelNotasDeEntrada = R("FlPermitidoRelNotasDeEntrada") Else .FlPermitidoRelNotasDeEntrada = String.Empty
                    If Not R("FlPermitidoRelNotasDeSaida") Is DBNull.Value Then .FlPermitidoRelNotasDeSaida = R("FlPermitidoRelNotasDeSaida") Else .FlPermitidoRelNotasDeSaida = String.Empty
                    If Not R("FlPermitidoRelPagamentos") Is DBNull.Value Then .FlPermitidoRelPagamentos = R("FlPermitidoRelPagamentos") Else .FlPermitidoRelPagamentos = String.Empty
                    If Not R("FlPermitidoRelPrecoNegociado") Is DBNull.Value Then .FlPermitidoRelPrecoNegociado = R("FlPermitidoRelPrecoNegociado") Else .FlPermitidoRelPrecoNegociado = String.Empty
                    If Not R("FlPermitidoRelPrecos") Is DBNull.Value Then .FlPermitidoRelPrecos = R("FlPermitidoRelPrecos") Else .FlPermitidoRelPrecos = String.Empty
                    If Not R("FlPermitidoRelPrecoVendaMargem") Is DBNull.Value Then .FlPermitidoRelPrecoVendaMargem = R("FlPermitidoRelPrecoVendaMargem") Else .FlPermitidoRelPrecoVendaMargem = String.Empty
                    If Not R("FlPermitidoRelRecebimentoVendas") Is DBNull.Value Then .FlPermitidoRelRecebimentoVendas = R("FlPermitidoRelRecebimentoVendas") Else .FlPermitidoRelRecebimentoVendas = String.Empty
                    If Not R("FlPermitidoRelSugestaoDeCompra") Is DBNull.Value Then .FlPermitidoRelSugestaoDeCompra = R("FlPermitidoRelSugestaoDeCompra") Else .FlPermitidoRelSugestaoDeCompra = String.Empty
                    If Not R("FlPermitidoRelVeiculos") Is DBNull.Value Then .FlPermitidoRelVeiculos = R("FlPermitidoRelVeiculos") Else .FlPermitidoRelVeiculos = String.Empty
                    If Not R("FlPermitidoRelVendas") Is DBNull.Value Then .FlPermitidoRelVendas = R("FlPermitidoRelVendas") Else .FlPermitidoRelVendas = String.Empty
                    ' FlRBalancete_I is the only flag with the FlR prefix and has only the _I
                    ' column.
                    If Not R("FlRBalancete_I") Is DBNull.Value Then .FlRBalanceteI = R("FlRBalancete_I") Else .FlRBalanceteI = String.Empty
                    ' The Caixa Geral and Carta Frete permissions put the varying part in
                    ' front (Ic_Alterar..., Ic_Consultar..., Ic_Excluir..., Ic_Incluir...),
                    ' not in a suffix. A search by suffix will miss them.
                    If Not R("Ic_AlterarCaixaGeral") Is DBNull.Value Then .IcAlterarCaixaGeral = R("Ic_AlterarCaixaGeral") Else .IcAlterarCaixaGeral = String.Empty
                    ' The Carta Frete flags are interleaved with the Caixa Geral ones, one action
                    ' at a time: both Alterar flags, then both Consultar flags, then both Excluir,
                    ' then both Incluir.
                    If Not R("Ic_AlterarCartaFrete") Is DBNull.Value Then .IcAlterarCartaFrete = R("Ic_AlterarCartaFrete") Else .IcAlterarCartaFrete = String.Empty
                    If Not R("Ic_ConsultarCaixaGeral") Is DBNull.Value Then .IcConsultarCaixaGeral = R("Ic_ConsultarCaixaGeral") Else .IcConsultarCaixaGeral = String.Empty
                    If Not R("Ic_ConsultarCartaFrete") Is DBNull.Value Then .IcConsultarCartaFrete = R("Ic_ConsultarCartaFrete") Else .IcConsultarCartaFrete = String.Empty
                    ' Ic_DefinirLimiteCredito sits between the Consultar and Excluir pairs but is
                    ' a separate standalone flag, not part of either pair.
                    If Not R("Ic_DefinirLimiteCredito") Is DBNull.Value Then .IcDefinirLimiteCredito = R("Ic_DefinirLimiteCredito") Else .IcDefinirLimiteCredito = String.Empty
                    If Not R("Ic_ExcluirCaixaGeral") Is DBNull.Value Then .IcExcluirCaixaGeral = R("Ic_ExcluirCaixaGeral") Else .IcExcluirCaixaGeral = String.Empty
                    If Not R("Ic_ExcluirCartaFrete") Is DBNull.Value Then .IcExcluirCartaFrete = R("Ic_ExcluirCartaFrete") Else .IcExcluirCartaFrete = String.Empty
                    If Not R("Ic_IncluirCaixaGeral") Is DBNull.Value Then .IcIncluirCaixaGeral = R("Ic_IncluirCaixaGeral") Else .IcIncluirCaixaGeral = String.Empty
                    If Not R("Ic_IncluirCartaFrete") Is DBNull.Value Then .IcIncluirCartaFrete = R("Ic_IncluirCartaFrete") Else .IcIncluirCartaFrete = String.Empty
                    ' A NULL loads as False here instead of an empty string, so this field's
                    ' unset value differs from the Ic_ flags around it.
                    If Not R("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") Is DBNull.Value Then .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = R("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") Else .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                    ' The NULL default is back to String.Empty after the False case just above.
                    If Not R("Ic_PermitidoConciliarBanco") Is DBNull.Value Then .IcPermitidoConciliarBanco = R("Ic_PermitidoConciliarBanco") Else .IcPermitidoConciliarBanco = String.Empty
                    If Not R("Ic_PermitidoConciliarCaixaGeral") Is DBNull.Value Then .IcPermitidoConciliarCaixaGeral = R("Ic_PermitidoConciliarCaixaGeral") Else .IcPermitidoConciliarCaixaGeral = String.Empty

                    ' A standalone flag. Its NULL loads as String.Empty, like most of the Ic_
                    ' flags around it.
                    If Not R("Ic_PermitidoCorrigirValorDasSangrias") Is DBNull.Value Then .IcPermitidoCorrigirValorDasSangrias = R("Ic_PermitidoCorrigirValorDasSangrias") Else .IcPermitidoCorrigirValorDasSangrias = String.Empty
                    If Not R("Ic_PermitidoDesconciliarBanco") Is DBNull.Value Then .IcPermitidoDesconciliarBanco = R("Ic_PermitidoDesconciliarBanco") Else .IcPermitidoDesconciliarBanco = String.Empty
                    If Not R("Ic_PermitidoDesconciliarCaixaGeral") Is DBNull.Value Then .IcPermitidoDesconciliarCaixaGeral = R("Ic_PermitidoDesconciliarCaixaGeral") Else .IcPermitidoDesconciliarCaixaGeral = String.Empty

                    ' Another standalone Ic_Permitido flag, mapped by its full column name.
                    If Not R("Ic_PermitidoVisualizarEstoqueNoInventario") Is DBNull.Value Then .IcPermitidoVisualizarEstoqueNoInventario = R("Ic_PermitidoVisualizarEstoqueNoInventario") Else .IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                    ' This name uses Permitir, where the flags above use Permitido. Both forms
                    ' occur among these columns, so copy each one exactly.
                    If Not R("Ic_PermitirConciliarTanques") Is DBNull.Value Then .IcPermitirConciliarTanques = R("Ic_PermitirConciliarTanques") Else .IcPermitirConciliarTanques = String.Empty

                    ' A single flag whose name covers both debits and credits. There are not two
                    ' separate columns for them here.
                    If Not R("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") Is DBNull.Value Then .IcPermitirLancarOutrosDebitosEOutrosCreditos = R("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") Else .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                    ' A standalone flag. The next one, Ic_PermitirVerAbastecimentoOutrosNoPDV,
                    ' uses a different NULL default.
                    If Not R("Ic_PermitirTransferirEmbalagem") Is DBNull.Value Then .IcPermitirTransferirEmbalagem = R("Ic_PermitirTransferirEmbalagem") Else .IcPermitirTransferirEmbalagem = String.Empty
                    ' A NULL loads as "0" here, as for FlMPermitidoAfericoes, not as
                    ' String.Empty.
                    If Not R("Ic_PermitirVerAbastecimentoOutrosNoPDV") Is DBNull.Value Then .IcPermitirVerAbastecimentoOutrosNoPDV = R("Ic_PermitirVerAbastecimentoOutrosNoPDV") Else .IcPermitirVerAbastecimentoOutrosNoPDV = "0"
                    ' A NULL also loads as False here.
                    If Not R("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = R("Ic_Sincronizado") Else .IcSincronizado = False
                    ' A NULL Nm_Usuario loads as String.Empty, the same value as the NmUsuario
                    ' filter's default. Once loaded, a missing name and an empty one look alike.
                    If Not R("Nm_Usuario") Is DBNull.Value Then .NmUsuario = R("Nm_Usuario") Else .NmUsuario = String.Empty
                    ' A NULL access level loads as 0. This method does not check the level's
                    ' range.
                    If Not R("No_NivelAcessoUsuario") Is DBNull.Value Then .NoNivelAcessoUsuario = R("No_NivelAcessoUsuario") Else .NoNivelAcessoUsuario = 0

                    ' Both discount limits load as 0 when NULL, and this method passes on
                    ' whatever the columns hold without checking their range. For example, a
                    ' NULL Tx_MaximoDescontoCF and a stored Tx_MaximoDescontoItemCF of 5 give
                    ' 0 and 5.
                    If Not R("Tx_MaximoDescontoCF") Is DBNull.Value Then .TxMaximoDescontoCF = R("Tx_MaximoDescontoCF") Else .TxMaximoDescontoCF = 0
                    ' Read separately from Tx_MaximoDescontoCF. Nothing here compares the per-item
                    ' limit with the overall limit.
                    If Not R("Tx_MaximoDescontoItemCF") Is DBNull.Value Then .TxMaximoDescontoItemCF = R("Tx_MaximoDescontoItemCF") Else .TxMaximoDescontoItemCF = 0
                    ' The employee name is read from the same row as the user columns, so the
                    ' result of _consultar has to carry it. When both Cd_Funcionario and
                    ' Nm_Funcionario are NULL, the user ends up with CdFuncionario 0 and an
                    ' empty NmFuncionario.
                    If Not R("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = R("Nm_Funcionario") Else .NmFuncionario = String.Empty

                    ' A standalone flag placed after the employee name. Its NULL loads as
                    ' String.Empty.
                    If Not R("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") Is DBNull.Value Then .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = R("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") Else .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty


                    ' This group is read in the order C, E, I, A, unlike the others. Since
                    ' every read is by name, the order has no effect.
                    If Not R("FlMEntregador_C") Is DBNull.Value Then .FlMEntregadorC = R("FlMEntregador_C") Else .FlMEntregadorC = String.Empty
                    ' FlMEntregador_E is read between _C and _I. Each column is still fetched by
                    ' name from the current row.
                    If Not R("FlMEntregador_E") Is DBNull.Value Then .FlMEntregadorE = R("FlMEntregador_E") Else .FlMEntregadorE = String.Empty
                    If Not R("FlMEntregador_I") Is DBNull.Value Then .FlMEntregadorI = R("FlMEntregador_I") Else .FlMEntregadorI = String.Empty
                    ' FlMEntregador_A comes last in its group here. No other read depends on it
                    ' being loaded first.
                    If Not R("FlMEntregador_A") Is DBNull.Value Then .FlMEntregadorA = R("FlMEntregador_A") Else .FlMEntregadorA = String.Empty

                    ' Ic_AndamentoPedido is a single unsuffixed flag between the FlMEntregador and
                    ' fidelity groups.
                    If Not R("Ic_AndamentoPedido") Is DBNull.Value Then .IcAndamentoPedido = R("Ic_AndamentoPedido") Else .IcAndamentoPedido = String.Empty

                    ' The stems that follow are read in the order I, A, C, E; for the same
                    ' reason, that order does not matter.
                    If Not R("Ic_ParametroFidelidade") Is DBNull.Value Then .IcParametroFidelidade = R("Ic_ParametroFidelidade") Else .IcParametroFidelidade = String.Empty
                    ' Ic_RegraPontuacao is a full group of four. It is separate from
                    ' Ic_ParametroFidelidade just above, which has no suffix.
                    If Not R("Ic_RegraPontuacao_I") Is DBNull.Value Then .IcRegraPontuacaoI = R("Ic_RegraPontuacao_I") Else .IcRegraPontuacaoI = String.Empty
                    If Not R("Ic_RegraPontuacao_A") Is DBNull.Value Then .IcRegraPontuacaoA = R("Ic_RegraPontuacao_A") Else .IcRegraPontuacaoA = String.Empty
                    If Not R("Ic_RegraPontuacao_C") Is DBNull.Value Then .IcRegraPontuacaoC = R("Ic_RegraPontuacao_C") Else .IcRegraPontuacaoC = String.Empty
                    If Not R("Ic_RegraPontuacao_E") Is DBNull.Value Then .IcRegraPontuacaoE = R("Ic_RegraPontuacao_E") Else .IcRegraPontuacaoE = String.Empty


                    ' Ic_ClienteFidelidade is a full group of four, read in the I, A, C, E order.
                    If Not R("Ic_ClienteFidelidade_I") Is DBNull.Value Then .IcClienteFidelidadeI = R("Ic_ClienteFidelidade_I") Else .IcClienteFidelidadeI = String.Empty
                    If Not R("Ic_ClienteFidelidade_A") Is DBNull.Value Then .IcClienteFidelidadeA = R("Ic_ClienteFidelidade_A") Else .IcClienteFidelidadeA = String.Empty
                    If Not R("Ic_ClienteFidelidade_C") Is DBNull.Value Then .IcClienteFidelidadeC = R("Ic_ClienteFidelidade_C") Else .IcClienteFidelidadeC = String.Empty
                    If Not R("Ic_ClienteFidelidade_E") Is DBNull.Value Then .IcClienteFidelidadeE = R("Ic_ClienteFidelidade_E") Else .IcClienteFidelidadeE = String.Empty

                    ' The property name joins RFID and the suffix with no separator, so
                    ' Ic_EtiquetaRFID_I maps to IcEtiquetaRFIDI.
                    If Not R("Ic_EtiquetaRFID_I") Is DBNull.Value Then .IcEtiquetaRFIDI = R("Ic_EtiquetaRFID_I") Else .IcEtiquetaRFIDI = String.Empty
                    If Not R("Ic_EtiquetaRFID_A") Is DBNull.Value Then .IcEtiquetaRFIDA = R("Ic_EtiquetaRFID_A") Else .IcEtiquetaRFIDA = String.Empty
                    If Not R("Ic_EtiquetaRFID_C") Is DBNull.Value Then .IcEtiquetaRFIDC = R("Ic_EtiquetaRFID_C") Else .IcEtiquetaRFIDC = String.Empty
                    If Not R("Ic_EtiquetaRFID_E") Is DBNull.Value Then .IcEtiquetaRFIDE = R("Ic_EtiquetaRFID_E") Else .IcEtiquetaRFIDE = String.Empty

                    ' Ic_PontosFidelidade is a full group of four. It is separate from
                    ' Ic_LancamentoPontoProgramaFidelidade, loaded further down.
                    If Not R("Ic_PontosFidelidade_I") Is DBNull.Value Then .IcPontosFidelidadeI = R("Ic_PontosFidelidade_I") Else .IcPontosFidelidadeI = String.Empty
                    If Not R("Ic_PontosFidelidade_A") Is DBNull.Value Then .IcPontosFidelidadeA = R("Ic_PontosFidelidade_A") Else .IcPontosFidelidadeA = String.Empty
                    If Not R("Ic_PontosFidelidade_C") Is DBNull.Value Then .IcPontosFidelidadeC = R("Ic_PontosFidelidade_C") Else .IcPontosFidelidadeC = String.Empty
                    If Not R("Ic_PontosFidelidade_E") Is DBNull.Value Then .IcPontosFidelidadeE = R("Ic_PontosFidelidade_E") Else .IcPontosFidelidadeE = String.Empty

                    ' Ic_ResgateFidelidade is a full group of four. It is not the same as
                    ' Ic_ResgateCheque, loaded later.
                    If Not R("Ic_ResgateFidelidade_I") Is DBNull.Value Then .IcResgateFidelidadeI = R("Ic_ResgateFidelidade_I") Else .IcResgateFidelidadeI = String.Empty
                    If Not R("Ic_ResgateFidelidade_A") Is DBNull.Value Then .IcResgateFidelidadeA = R("Ic_ResgateFidelidade_A") Else .IcResgateFidelidadeA = String.Empty
                    If Not R("Ic_ResgateFidelidade_C") Is DBNull.Value Then .IcResgateFidelidadeC = R("Ic_ResgateFidelidade_C") Else .IcResgateFidelidadeC = String.Empty
                    If Not R("Ic_ResgateFidelidade_E") Is DBNull.Value Then .IcResgateFidelidadeE = R("Ic_ResgateFidelidade_E") Else .IcResgateFidelidadeE = String.Empty

                    ' Ic_Brinde is the last group read in the I, A, C, E order. The groups after
                    ' Ds_VariavelDeAmbiente go back to A, C, E, I.
                    If Not R("Ic_Brinde_I") Is DBNull.Value Then .IcBrindeI = R("Ic_Brinde_I") Else .IcBrindeI = String.Empty
                    If Not R("Ic_Brinde_A") Is DBNull.Value Then .IcBrindeA = R("Ic_Brinde_A") Else .IcBrindeA = String.Empty
                    If Not R("Ic_Brinde_C") Is DBNull.Value Then .IcBrindeC = R("Ic_Brinde_C") Else .IcBrindeC = String.Empty
                    If Not R("Ic_Brinde_E") Is DBNull.Value Then .IcBrindeE = R("Ic_Brinde_E") Else .IcBrindeE = String.Empty

                    ' Ds_VariavelDeAmbiente is a text value copied as stored. A NULL gives
                    ' String.Empty, and nothing here reads or checks its content.
                    If Not R("Ds_VariavelDeAmbiente") Is DBNull.Value Then .DsVariavelDeAmbiente = R("Ds_VariavelDeAmbiente") Else .DsVariavelDeAmbiente = String.Empty

                    ' Several stems from here carry only some of the four suffixes, such as
                    ' only _C for this one. Read only the columns that exist rather than
                    ' assuming a full group.
                    If Not R("Ic_Abastecimento_C") Is DBNull.Value Then .IcAbastecimentoC = R("Ic_Abastecimento_C") Else .IcAbastecimentoC = String.Empty

                    If Not R("Ic_Adquirente_A") Is DBNull.Value Then .IcAdquirenteA = R("Ic_Adquirente_A") Else .IcAdquirenteA = String.Empty
                    If Not R("Ic_Adquirente_C") Is DBNull.Value Then .IcAdquirenteC = R("Ic_Adquirente_C") Else .IcAdquirenteC = String.Empty
                    If Not R("Ic_Adquirente_E") Is DBNull.Value Then .IcAdquirenteE = R("Ic_Adquirente_E") Else .IcAdquirenteE = String.Empty
                    If Not R("Ic_Adquirente_I") Is DBNull.Value Then .IcAdquirenteI = R("Ic_Adquirente_I") Else .IcAdquirenteI = String.Empty

                    ' Ic_ChequeTroco is a full group of four.
                    If Not R("Ic_ChequeTroco_A") Is DBNull.Value Then .IcChequeTrocoA = R("Ic_ChequeTroco_A") Else .IcChequeTrocoA = String.Empty
                    If Not R("Ic_ChequeTroco_C") Is DBNull.Value Then .IcChequeTrocoC = R("Ic_ChequeTroco_C") Else .IcChequeTrocoC = String.Empty
                    If Not R("Ic_ChequeTroco_E") Is DBNull.Value Then .IcChequeTrocoE = R("Ic_ChequeTroco_E") Else .IcChequeTrocoE = String.Empty
                    If Not R("Ic_ChequeTroco_I") Is DBNull.Value Then .IcChequeTrocoI = R("Ic_ChequeTroco_I") Else .IcChequeTrocoI = String.Empty

                    ' Only _A and _C are read for this stem.
                    If Not R("Ic_ConciliacaoCartao_A") Is DBNull.Value Then .IcConciliacaoCartaoA = R("Ic_ConciliacaoCartao_A") Else .IcConciliacaoCartaoA = String.Empty
                    ' The _C flag of the two-column Ic_ConciliacaoCartao stem. It is separate from
                    ' the FechamentoCartao flags loaded further down.
                    If Not R("Ic_ConciliacaoCartao_C") Is DBNull.Value Then .IcConciliacaoCartaoC = R("Ic_ConciliacaoCartao_C") Else .IcConciliacaoCartaoC = String.Empty

                    ' Ic_Ctrc is a full group of four; each NULL loads as String.Empty.
                    If Not R("Ic_Ctrc_A") Is DBNull.Value Then .IcCtrcA = R("Ic_Ctrc_A") Else .IcCtrcA = String.Empty
                    If Not R("Ic_Ctrc_C") Is DBNull.Value Then .IcCtrcC = R("Ic_Ctrc_C") Else .IcCtrcC = String.Empty
                    If Not R("Ic_Ctrc_E") Is DBNull.Value Then .IcCtrcE = R("Ic_Ctrc_E") Else .IcCtrcE = String.Empty
                    If Not R("Ic_Ctrc_I") Is DBNull.Value Then .IcCtrcI = R("Ic_Ctrc_I") Else .IcCtrcI = String.Empty

                    ' Ic_Deposito is a full group of four.
                    If Not R("Ic_Deposito_A") Is DBNull.Value Then .IcDepositoA = R("Ic_Deposito_A") Else .IcDepositoA = String.Empty
                    If Not R("Ic_Deposito_C") Is DBNull.Value Then .IcDepositoC = R("Ic_Deposito_C") Else .IcDepositoC = String.Empty
                    If Not R("Ic_Deposito_E") Is DBNull.Value Then .IcDepositoE = R("Ic_Deposito_E") Else .IcDepositoE = String.Empty
                    If Not R("Ic_Deposito_I") Is DBNull.Value Then .IcDepositoI = R("Ic_Deposito_I") Else .IcDepositoI = String.Empty

                    ' Only _C is read for this stem.
                    If Not R("Ic_Estoque_C") Is DBNull.Value Then .IcEstoqueC = R("Ic_Estoque_C") Else .IcEstoqueC = String.Empty

                    ' Ic_EventoFolhaPagamento is a full group of four. It is separate from the
                    ' Ic_FolhaPagamento group that follows.
                    If Not R("Ic_EventoFolhaPagamento_A") Is DBNull.Value Then .IcEventoFolhaPagamentoA = R("Ic_EventoFolhaPagamento_A") Else .IcEventoFolhaPagamentoA = String.Empty
                    If Not R("Ic_EventoFolhaPagamento_C") Is DBNull.Value Then .IcEventoFolhaPagamentoC = R("Ic_EventoFolhaPagamento_C") Else .IcEventoFolhaPagamentoC = String.Empty
                    If Not R("Ic_EventoFolhaPagamento_E") Is DBNull.Value Then .IcEventoFolhaPagamentoE = R("Ic_EventoFolhaPagamento_E") Else .IcEventoFolhaPagamentoE = String.Empty
                    If Not R("Ic_EventoFolhaPagamento_I") Is DBNull.Value Then .IcEventoFolhaPagamentoI = R("Ic_EventoFolhaPagamento_I") Else .IcEventoFolhaPagamentoI = String.Empty

                    ' Ic_ExportacaoArquivoFiscal is a single flag with no suffix.
                    If Not R("Ic_ExportacaoArquivoFiscal") Is DBNull.Value Then .IcExportacaoArquivoFiscal = R("Ic_ExportacaoArquivoFiscal") Else .IcExportacaoArquivoFiscal = String.Empty

                    ' Ic_FolhaPagamento is a full group of four, independent of the
                    ' Ic_EventoFolhaPagamento flags above.
                    If Not R("Ic_FolhaPagamento_A") Is DBNull.Value Then .IcFolhaPagamentoA = R("Ic_FolhaPagamento_A") Else .IcFolhaPagamentoA = String.Empty
                    If Not R("Ic_FolhaPagamento_C") Is DBNull.Value Then .IcFolhaPagamentoC = R("Ic_FolhaPagamento_C") Else .IcFolhaPagamentoC = String.Empty
                    If Not R("Ic_FolhaPagamento_E") Is DBNull.Value Then .IcFolhaPagamentoE = R("Ic_FolhaPagamento_E") Else .IcFolhaPagamentoE = String.Empty
                    If Not R("Ic_FolhaPagamento_I") Is DBNull.Value Then .IcFolhaPagamentoI = R("Ic_FolhaPagamento_I") Else .IcFolhaPagamentoI = String.Empty

                    ' Only _A and _C are read for this stem as well.
                    If Not R("Ic_GradeComissao_A") Is DBNull.Value Then .IcGradeComissaoA = R("Ic_GradeComissao_A") Else .IcGradeComissaoA = String.Empty
                    ' The _C flag of the two-column Ic_GradeComissao stem.
                    If Not R("Ic_GradeComissao_C") Is DBNull.Value Then .IcGradeComissaoC = R("Ic_GradeComissao_C") Else .IcGradeComissaoC = String.Empty

                    ' Single _C flags follow for several stems; each NULL loads as
                    ' String.Empty.
                    If Not R("Ic_Haver_C") Is DBNull.Value Then .IcHaverC = R("Ic_Haver_C") Else .IcHaverC = String.Empty

                    ' Ic_Inadimplencia_C is another single _C flag. It is separate from the
                    ' FlPermitidoRelInadimplencia report flag loaded earlier.
                    If Not R("Ic_Inadimplencia_C") Is DBNull.Value Then .IcInadimplenciaC = R("Ic_Inadimplencia_C") Else .IcInadimplenciaC = String.Empty
                    ' A single unsuffixed flag. It is not part of the Ic_Resultado_C flag loaded
                    ' later.
                    If Not R("Ic_InformacoesGerenciaisEResultado") Is DBNull.Value Then .IcInformacoesGerenciaisEResultado = R("Ic_InformacoesGerenciaisEResultado") Else .IcInformacoesGerenciaisEResultado = String.Empty

                    If Not R("Ic_LancamentoPontoProgramaFidelidade_A") Is DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeA = R("Ic_LancamentoPontoProgramaFidelidade_A") Else .IcLancamentoPontoProgramaFidelidadeA = String.Empty
                    If Not R("Ic_LancamentoPontoProgramaFidelidade_C") Is DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeC = R("Ic_LancamentoPontoProgramaFidelidade_C") Else .IcLancamentoPontoProgramaFidelidadeC = String.Empty
                    If Not R("Ic_LancamentoPontoProgramaFidelidade_E") Is DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeE = R("Ic_LancamentoPontoProgramaFidelidade_E") Else .IcLancamentoPontoProgramaFidelidadeE = String.Empty
                    If Not R("Ic_LancamentoPontoProgramaFidelidade_I") Is DBNull.Value Then .IcLancamentoPontoProgramaFidelidadeI = R("Ic_LancamentoPontoProgramaFidelidade_I") Else .IcLancamentoPontoProgramaFidelidadeI = String.Empty

                    ' Ic_MovimentoCombustivel_C is a single _C flag. It is separate from the
                    ' FlPermitidoRelMovimentoDeCombustiveis report flag.
                    If Not R("Ic_MovimentoCombustivel_C") Is DBNull.Value Then .IcMovimentoCombustivelC = R("Ic_MovimentoCombustivel_C") Else .IcMovimentoCombustivelC = String.Empty

                    ' Ic_NegociacaoPreco is a full group of four. It is not the same as Ic_Preco_C
                    ' or FlPermitidoRelPrecoNegociado.
                    If Not R("Ic_NegociacaoPreco_A") Is DBNull.Value Then .IcNegociacaoPrecoA = R("Ic_NegociacaoPreco_A") Else .IcNegociacaoPrecoA = String.Empty
                    If Not R("Ic_NegociacaoPreco_C") Is DBNull.Value Then .IcNegociacaoPrecoC = R("Ic_NegociacaoPreco_C") Else .IcNegociacaoPrecoC = String.Empty
                    If Not R("Ic_NegociacaoPreco_E") Is DBNull.Value Then .IcNegociacaoPrecoE = R("Ic_NegociacaoPreco_E") Else .IcNegociacaoPrecoE = String.Empty
                    If Not R("Ic_NegociacaoPreco_I") Is DBNull.Value Then .IcNegociacaoPrecoI = R("Ic_NegociacaoPreco_I") Else .IcNegociacaoPrecoI = String.Empty

                    ' Ic_Pagamento_C, Ic_Preco_C and Ic_Recebimento_C are three single _C flags
                    ' read one after another.
                    If Not R("Ic_Pagamento_C") Is DBNull.Value Then .IcPagamentoC = R("Ic_Pagamento_C") Else .IcPagamentoC = String.Empty
                    If Not R("Ic_Preco_C") Is DBNull.Value Then .IcPrecoC = R("Ic_Preco_C") Else .IcPrecoC = String.Empty
                    If Not R("Ic_Recebimento_C") Is DBNull.Value Then .IcRecebimentoC = R("Ic_Recebimento_C") Else .IcRecebimentoC = String.Empty

                    ' Ic_Receita is a full group of four.
                    If Not R("Ic_Receita_A") Is DBNull.Value Then .IcReceitaA = R("Ic_Receita_A") Else .IcReceitaA = String.Empty
                    If Not R("Ic_Receita_C") Is DBNull.Value Then .IcReceitaC = R("Ic_Receita_C") Else .IcReceitaC = String.Empty
                    If Not R("Ic_Receita_E") Is DBNull.Value Then .IcReceitaE = R("Ic_Receita_E") Else .IcReceitaE = String.Empty
                    If Not R("Ic_Receita_I") Is DBNull.Value Then .IcReceitaI = R("Ic_Receita_I") Else .IcReceitaI = String.Empty

                    ' Ic_ResgateCheque is a full group of four; each NULL loads as String.Empty.
                    If Not R("Ic_ResgateCheque_A") Is DBNull.Value Then .IcResgateChequeA = R("Ic_ResgateCheque_A") Else .IcResgateChequeA = String.Empty
                    If Not R("Ic_ResgateCheque_C") Is DBNull.Value Then .IcResgateChequeC = R("Ic_ResgateCheque_C") Else .IcResgateChequeC = String.Empty
                    If Not R("Ic_ResgateCheque_E") Is DBNull.Value Then .IcResgateChequeE = R("Ic_ResgateCheque_E") Else .IcResgateChequeE = String.Empty
                    If Not R("Ic_ResgateCheque_I") Is DBNull.Value Then .IcResgateChequeI = R("Ic_ResgateCheque_I") Else .IcResgateChequeI = String.Empty

                    ' Ic_Resultado_C is a single _C flag.
                    If Not R("Ic_Resultado_C") Is DBNull.Value Then .IcResultadoC = R("Ic_Resultado_C") Else .IcResultadoC = String.Empty

                    ' Ic_Saque is the last group of four in this mapping.
                    If Not R("Ic_Saque_A") Is DBNull.Value Then .IcSaqueA = R("Ic_Saque_A") Else .IcSaqueA = String.Empty
                    If Not R("Ic_Saque_C") Is DBNull.Value Then .IcSaqueC = R("Ic_Saque_C") Else .IcSaqueC = String.Empty
                    If Not R("Ic_Saque_E") Is DBNull.Value Then .IcSaqueE = R("Ic_Saque_E") Else .IcSaqueE = String.Empty
                    If Not R("Ic_Saque_I") Is DBNull.Value Then .IcSaqueI = R("Ic_Saque_I") Else .IcSaqueI = String.Empty

                    ' A NULL day limit loads as 0. This method does not decide what 0 means
                    ' for the code that reads it.
                    If Not R("Qt_MaximoDiasPermitidoGerarNfeDeNfce") Is DBNull.Value Then .QtMaximoDiasPermitidoGerarNfeDeNfce = R("Qt_MaximoDiasPermitidoGerarNfeDeNfce") Else .QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                    ' These four share the stem FechamentoCartao with the varying part in
                    ' front, not as a _A/_C/_E/_I suffix.
                    If Not R("Ic_IncluirFechamentoCartao") Is DBNull.Value Then .IcIncluirFechamentoCartao = R("Ic_IncluirFechamentoCartao") Else .IcIncluirFechamentoCartao = String.Empty
                    ' Ic_AlterarFechamentoCartao loads independently of Ic_IncluirFechamentoCartao
                    ' above. A NULL in one does not affect the other.
                    If Not R("Ic_AlterarFechamentoCartao") Is DBNull.Value Then .IcAlterarFechamentoCartao = R("Ic_AlterarFechamentoCartao") Else .IcAlterarFechamentoCartao = String.Empty
                    If Not R("Ic_ConsultarFechamentoCartao") Is DBNull.Value Then .IcConsultarFechamentoCartao = R("Ic_ConsultarFechamentoCartao") Else .IcConsultarFechamentoCartao = String.Empty
                    If Not R("Ic_ExcluirFechamentoCartao") Is DBNull.Value Then .IcExcluirFechamentoCartao = R("Ic_ExcluirFechamentoCartao") Else .IcExcluirFechamentoCartao = String.Empty

                    ' Ic_ExcluirItemDeNfce is a standalone flag. Its NULL loads as String.Empty.
                    If Not R("Ic_ExcluirItemDeNfce") Is DBNull.Value Then .IcExcluirItemDeNfce = R("Ic_ExcluirItemDeNfce") Else .IcExcluirItemDeNfce = String.Empty

                    ' Ic_CancelarNfce and Ic_InutilizarNfce are two separate standalone flags,
                    ' read one after the other.
                    If Not R("Ic_CancelarNfce") Is DBNull.Value Then .IcCancelarNfce = R("Ic_CancelarNfce") Else .IcCancelarNfce = String.Empty
                    If Not R("Ic_InutilizarNfce") Is DBNull.Value Then .IcInutilizarNfce = R("Ic_InutilizarNfce") Else .IcInutilizarNfce = String.Empty
                    ' The last permission flag read before the checksum. A NULL loads as
                    ' String.Empty.
                    If Not R("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") Is DBNull.Value Then .IcPermitidoInformarDataAberturaCaixaNoGerencial = R("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") Else .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty


                    ' The checksum is copied as stored. Nothing here recomputes or compares
                    ' it, and a NULL becomes 0.
                    If Not R("No_CheckSum") Is DBNull.Value Then .NoCheckSum = R("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' The object is added only after all of its columns have loaded. If any read
                ' fails, the exception leaves the loop and no list is returned, so callers
                ' never see a user with only part of its flags filled.
                lista.Add(obj)
            End While
        Catch ex As Exception
            ' All errors leave this method as exceptions, the permission refusal included.
            ' Callers must handle them rather than test for an empty list.
            Throw (ex)
        Finally
            ' Runs after success, after the permission refusal and after any read or
            ' conversion error, so this method never leaves the connection open.
            BDados.FecharConexao()
            ' R is still Nothing when the permission check or _consultar itself threw, which
            ' is why the close is guarded.
            If Not R Is Nothing Then R.Close()
        End Try

        ' Never Nothing: one UsuarioBO per row read, in the order the reader returned them.
        Return lista
    End Function


End Class
