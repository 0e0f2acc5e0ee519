' Copies one stored user record into the properties of a UsuarioBO object: a large set of
' permission flags plus a few names, limits and counters. Callers set CdPessoaUsuaria, CdUsuario
' and BDados first. The single method checks both codes, asks FabricaDeDados for an IUsuarioDAL,
' and passes those values to it to get a DbDataReader, a type from System.Data.Common. The first
' row, if there is one, is copied column by column by name; each column is either converted into
' its property or replaced by a fixed default when it holds DBNull. The method then clears
' _icFoiAtualizado, and on every path that obtained a reader it closes that reader in Finally
' before returning or rethrowing.
Imports System.Data.Common
Imports BriviLio.Valor.Controlador

Partial Public Class UsuarioBO


    ''' <summary>
    ''' Loads the user row selected by CdPessoaUsuaria and CdUsuario into this object's properties,
    ''' one column at a time. Both codes must be nonzero on entry. Each NULL column gets a fixed
    ''' default for its property: Nothing, an empty string, 0 or False. After a normal return,
    ''' _icFoiAtualizado is False.
    ''' </summary>
    Friend Sub _consultar()

        ' Both codes together select the user. A zero in either one stops the lookup before the
        ' factory or the database is touched, and no property changes.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdUsuario = 0 Then
            ' This is a plain Exception, the same base type rethrown for database failures below,
            ' so callers catching Exception see both cases through one handler.
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If

        ' The DAL comes from the factory, so this method depends only on the IUsuarioDAL
        ' interface. Which data-access code runs is decided by the factory.
        Dim UsuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
        ' Declared outside Try and set to Nothing so the Finally block can test it even when the
        ' DAL call throws before assigning it.
        Dim reader As DbDataReader = Nothing

        ' Only the DAL call and the row copy sit inside Try. The guard and the factory call above
        ' run before it, so an exception from FabricarUsuarioDAL propagates straight out without
        ' passing through the Catch or Finally below, and there is no reader yet to close.
        Try

            ' Only the two codes vary between calls; the last two arguments are always an empty
            ' string and 0. The reader is stepped once below, so if the result holds more than one
            ' row, only the first is copied and the rest are dropped when the reader is closed.
            reader = UsuarioDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdUsuario, "", 0)

            'Somente deve ter um registro nesse leitor. Então o If foi aplicado.
            If reader.Read Then

                'Cd_Funcionario
                If reader("Cd_Funcionario") IsNot DBNull.Value Then
                    ' Every assignment in this method copies an Object from the reader into a
                    ' typed property and relies on Visual Basic's implicit conversion. A stored
                    ' value that cannot convert to the property's type throws
                    ' InvalidCastException. The properties assigned before that point keep their
                    ' new values, the rest keep their old ones, and _icFoiAtualizado is not
                    ' cleared.
                    Me.CdFuncionario = reader("Cd_Funcionario")
                Else
                    ' Nothing gives the default of the property's type: 0 for a plain numeric
                    ' type, no value for a nullable one. The DBNull check is needed because
                    ' converting DBNull.Value to a number or a String throws InvalidCastException.
                    Me.CdFuncionario = Nothing
                End If

                'Cd_PessoaUsuaria
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' The code used for the lookup is overwritten with the value from the row, so
                    ' after loading the property holds what the database returned.
                    Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    ' A NULL here resets the lookup key to the default of its type. For a plain
                    ' numeric type that is 0, and a later call to this method on the same object
                    ' would then stop at the guard at the top.
                    Me.CdPessoaUsuaria = Nothing
                End If

                'Cd_Usuario
                If reader("Cd_Usuario") IsNot DBNull.Value Then
                    ' As with the other key, the row's value replaces the one the caller set for
                    ' the lookup. The code neither compares the two nor raises an error when they
                    ' differ.
                    Me.CdUsuario = reader("Cd_Usuario")
                Else
                    ' Same rule as for the other key. A NULL here zeroes the user code, and the
                    ' next lookup on this object throws before any database call.
                    Me.CdUsuario = Nothing
                End If

                'Ds_CriptoSenha
                If reader("Ds_CriptoSenha") IsNot DBNull.Value Then
                    ' A NULL encrypted password becomes an empty string rather than Nothing, so
                    ' string calls on the property do not meet a null reference. A stored empty
                    ' value and a NULL look the same after loading.
                    Me.DsCriptoSenha = reader("Ds_CriptoSenha")
                Else
                    ' An empty string, not Nothing, is the stored default for a NULL encrypted
                    ' password.
                    Me.DsCriptoSenha = String.Empty
                End If

                'Fl_DescontoAbastecimento
                If reader("Fl_DescontoAbastecimento") IsNot DBNull.Value Then
                    ' From here on, most flag columns follow one rule: a NULL becomes an empty
                    ' string. The few columns whose default is 0 or False are noted where they
                    ' occur.
                    Me.FlDescontoAbastecimento = reader("Fl_DescontoAbastecimento")
                Else
                    ' From this block on, a NULL in a flag column becomes an empty string unless a
                    ' block notes another default.
                    Me.FlDescontoAbastecimento = String.Empty
                End If

                'FlCBancos_A
                If reader("FlCBancos_A") IsNot DBNull.Value Then
                    ' The permission columns come in sets that share a stem and differ only by a
                    ' one-letter suffix after an underscore. Each column is copied to the property
                    ' of the same name without the underscore. A new column needs its own block
                    ' here and must also be returned by the DAL query. A name missing from the
                    ' result makes the reader's indexer throw IndexOutOfRangeException, and the
                    ' copy stops there.
                    Me.FlCBancosA = reader("FlCBancos_A")
                Else
                    ' A NULL FlCBancos_A still overwrites FlCBancosA with an empty string, so the
                    ' value the property held before the call is discarded. Every block in this
                    ' method assigns in both branches, so no property of the loaded row keeps an
                    ' older value once its block has run.
                    Me.FlCBancosA = String.Empty
                End If

                'FlcBancos_C
                If reader("FlcBancos_C") IsNot DBNull.Value Then
                    ' The property is written FlcBancosC with a lower-case c, while the block
                    ' above writes FlCBancosA. Visual Basic ignores case in identifiers, so the
                    ' spelling used here has no effect on which member is assigned.
                    Me.FlcBancosC = reader("FlcBancos_C")
                Else
                    ' Worked case: if FlCBancos_A holds a value and FlcBancos_C is NULL,
                    ' FlCBancosA takes the stored value and FlcBancosC becomes empty. Each suffix
                    ' is tested on its own, so a set can end up partly filled.
                    Me.FlcBancosC = String.Empty
                End If

                'FlcBancos_E
                If reader("FlcBancos_E") IsNot DBNull.Value Then
                    ' Each block passes the same column name to the reader's indexer twice, once
                    ' for the DBNull test and once for the copy. A renamed column must therefore
                    ' be changed in both strings and in the name the DAL query returns.
                    Me.FlcBancosE = reader("FlcBancos_E")
                Else
                    ' The IsNot test compares references. It works because DBNull.Value is the
                    ' single DBNull instance, so every NULL column hands back that same object.
                    Me.FlcBancosE = String.Empty
                End If

                'FlCBancos_I
                If reader("FlCBancos_I") IsNot DBNull.Value Then
                    ' Every copy in these blocks assigns an Object to a typed property. That
                    ' compiles only with Option Strict Off, unless the property is declared As
                    ' Object; turning Option Strict On would require an explicit conversion on
                    ' each such line.
                    Me.FlCBancosI = reader("FlCBancos_I")
                Else
                    Me.FlCBancosI = String.Empty
                End If

                'FlCBicos_A
                If reader("FlCBicos_A") IsNot DBNull.Value Then
                    ' The FlCBicos stem repeats the four-suffix pattern. No block reads a property
                    ' set by another block, so a set can be reordered, added or removed without
                    ' touching its neighbours, apart from which properties are already replaced if
                    ' a later column fails.
                    Me.FlCBicosA = reader("FlCBicos_A")
                Else
                    Me.FlCBicosA = String.Empty
                End If

                'FlCBicos_C
                If reader("FlCBicos_C") IsNot DBNull.Value Then
                    Me.FlCBicosC = reader("FlCBicos_C")
                Else
                    Me.FlCBicosC = String.Empty
                End If

                'FlCBicos_E
                If reader("FlCBicos_E") IsNot DBNull.Value Then
                    Me.FlCBicosE = reader("FlCBicos_E")
                Else
                    Me.FlCBicosE = String.Empty
                End If

                'FlCBicos_I
                If reader("FlCBicos_I") IsNot DBNull.Value Then
                    Me.FlCBicosI = reader("FlCBicos_I")
                Else
                    ' If any property in these sets were declared with a numeric or Boolean type,
                    ' assigning String.Empty to it would throw InvalidCastException, because an
                    ' empty string converts to neither. The NULL branch relies on these properties
                    ' accepting a string.
                    Me.FlCBicosI = String.Empty
                End If

                'FlcCarCob_A
                If reader("FlcCarCob_A") IsNot DBNull.Value Then
                    ' The FlcCarCob columns use a lower-case c after Fl in both the column strings
                    ' and the property names, and all four blocks of the set spell it that way.
                    Me.FlcCarCobA = reader("FlcCarCob_A")
                Else
                    Me.FlcCarCobA = String.Empty
                End If

                'FlcCarCob_C
                If reader("FlcCarCob_C") IsNot DBNull.Value Then
                    Me.FlcCarCobC = reader("FlcCarCob_C")
                Else
                    Me.FlcCarCobC = String.Empty
                End If

                'FlcCarCob_E
                If reader("FlcCarCob_E") IsNot DBNull.Value Then
                    Me.FlcCarCobE = reader("FlcCarCob_E")
                Else
                    ' Worked failure case: if FlcCarCob_I below is absent from the result,
                    ' FlcCarCobA, FlcCarCobC and FlcCarCobE already hold this row's values, while
                    ' FlcCarCobI and every property after it keep what they held before the call.
                    Me.FlcCarCobE = String.Empty
                End If

                'FlcCarCob_I
                If reader("FlcCarCob_I") IsNot DBNull.Value Then
                    Me.FlcCarCobI = reader("FlcCarCob_I")
                Else
                    Me.FlcCarCobI = String.Empty
                End If

                'FlCCartao_A
                If reader("FlCCartao_A") IsNot DBNull.Value Then
                    ' If FlCCartaoA is declared as String and the column is numeric, the implicit
                    ' conversion turns a stored 1 into the text "1". The property then holds the
                    ' digit as text, not a number.
                    Me.FlCCartaoA = reader("FlCCartao_A")
                Else
                    Me.FlCCartaoA = String.Empty
                End If

                'FlCCartao_C
                If reader("FlCCartao_C") IsNot DBNull.Value Then
                    ' If FlCCartaoC is declared as Boolean, Visual Basic converts a stored "True"
                    ' or "1" to True and "0" to False. Any other text, such as a single letter,
                    ' throws InvalidCastException and stops the copy at this column.
                    Me.FlCCartaoC = reader("FlCCartao_C")
                Else
                    Me.FlCCartaoC = String.Empty
                End If

                'FlCCartao_E
                If reader("FlCCartao_E") IsNot DBNull.Value Then
                    Me.FlCCartaoE = reader("FlCCartao_E")
                Else
                    Me.FlCCartaoE = String.Empty
                End If

                'FlCCartao_I
                If reader("FlCCartao_I") IsNot DBNull.Value Then
                    Me.FlCCartaoI = reader("FlCCartao_I")
                Else
                    Me.FlCCartaoI = String.Empty
                End If

                'FlCCliente_A
                If reader("FlCCliente_A") IsNot DBNull.Value Then
                    ' The four FlCCliente blocks are followed by five stems that share the same
                    ' prefix, ignoring case, but carry only an _I column each. Those are separate
                    ' columns with their own properties, not members of this set.
                    Me.FlCClienteA = reader("FlCCliente_A")
                Else
                    Me.FlCClienteA = String.Empty
                End If

                'FlCCliente_C
                If reader("FlCCliente_C") IsNot DBNull.Value Then
                    Me.FlCClienteC = reader("FlCCliente_C")
                Else
                    Me.FlCClienteC = String.Empty
                End If

                'FlCCliente_E
                If reader("FlCCliente_E") IsNot DBNull.Value Then
                    Me.FlCClienteE = reader("FlCCliente_E")
                Else
                    Me.FlCClienteE = String.Empty
                End If

                'FlCCliente_I
                If reader("FlCCliente_I") IsNot DBNull.Value Then
                    Me.FlCClienteI = reader("FlCCliente_I")
                Else
                    Me.FlCClienteI = String.Empty
                End If

                'FlcClienteCobBloq_I
                If reader("FlcClienteCobBloq_I") IsNot DBNull.Value Then
                    ' Some stems from here on have only one suffixed column rather than a set of
                    ' four. Each block still follows the same NULL-to-empty-string rule.
                    Me.FlcClienteCobBloqI = reader("FlcClienteCobBloq_I")
                Else
                    Me.FlcClienteCobBloqI = String.Empty
                End If

                'FlcClienteCom_I
                If reader("FlcClienteCom_I") IsNot DBNull.Value Then
                    ' No A, C or E column is read for FlcClienteCom, so this method sets only the
                    ' _I property of that stem.
                    Me.FlcClienteComI = reader("FlcClienteCom_I")
                Else
                    Me.FlcClienteComI = String.Empty
                End If

                'FlCClienteCred_I
                If reader("FlCClienteCred_I") IsNot DBNull.Value Then
                    Me.FlCClienteCredI = reader("FlCClienteCred_I")
                Else
                    Me.FlCClienteCredI = String.Empty
                End If

                'FlCClienteLibCredito_I
                If reader("FlCClienteLibCredito_I") IsNot DBNull.Value Then
                    Me.FlCClienteLibCreditoI = reader("FlCClienteLibCredito_I")
                Else
                    Me.FlCClienteLibCreditoI = String.Empty
                End If

                'FlCClienteLibVendaCupomAssinado_I
                If reader("FlCClienteLibVendaCupomAssinado_I") IsNot DBNull.Value Then
                    Me.FlCClienteLibVendaCupomAssinadoI = reader("FlCClienteLibVendaCupomAssinado_I")
                Else
                    Me.FlCClienteLibVendaCupomAssinadoI = String.Empty
                End If

                'FlCConBan_A
                If reader("FlCConBan_A") IsNot DBNull.Value Then
                    Me.FlCConBanA = reader("FlCConBan_A")
                Else
                    Me.FlCConBanA = String.Empty
                End If

                'FlCConBan_C
                If reader("FlCConBan_C") IsNot DBNull.Value Then
                    Me.FlCConBanC = reader("FlCConBan_C")
                Else
                    Me.FlCConBanC = String.Empty
                End If

                'FlCConBan_E
                If reader("FlCConBan_E") IsNot DBNull.Value Then
                    Me.FlCConBanE = reader("FlCConBan_E")
                Else
                    Me.FlCConBanE = String.Empty
                End If

                'FlCConBan_I
                If reader("FlCConBan_I") IsNot DBNull.Value Then
                    Me.FlCConBanI = reader("FlCConBan_I")
                Else
                    Me.FlCConBanI = String.Empty
                End If

                'FlcCondEspecialPreco_U
                If reader("FlcCondEspecialPreco_U") IsNot DBNull.Value Then
                    ' This column carries a _U suffix and is copied to the property with the same
                    ' name minus the underscore, like the others.
                    Me.FlcCondEspecialPrecoU = reader("FlcCondEspecialPreco_U")
                Else
                    Me.FlcCondEspecialPrecoU = String.Empty
                End If

                'FlCFornecedor_A
                If reader("FlCFornecedor_A") IsNot DBNull.Value Then
                    ' For String properties, the Visual Basic = operator treats Nothing and an
                    ' empty string as equal. A caller testing FlCFornecedorA = "" therefore sees a
                    ' NULL column and a stored empty value alike. A member call such as Length
                    ' fails only on Nothing, which none of the flag blocks ever assigns.
                    Me.FlCFornecedorA = reader("FlCFornecedor_A")
                Else
                    Me.FlCFornecedorA = String.Empty
                End If

                'FlCFornecedor_C
                If reader("FlCFornecedor_C") IsNot DBNull.Value Then
                    Me.FlCFornecedorC = reader("FlCFornecedor_C")
                Else
                    Me.FlCFornecedorC = String.Empty
                End If

                'FlCFornecedor_E
                If reader("FlCFornecedor_E") IsNot DBNull.Value Then
                    Me.FlCFornecedorE = reader("FlCFornecedor_E")
                Else
                    Me.FlCFornecedorE = String.Empty
                End If

                'FlCFornecedor_I
                If reader("FlCFornecedor_I") IsNot DBNull.Value Then
                    Me.FlCFornecedorI = reader("FlCFornecedor_I")
                Else
                    Me.FlCFornecedorI = String.Empty
                End If

                'FlCFuncionario_A
                If reader("FlCFuncionario_A") IsNot DBNull.Value Then
                    ' The FlCFuncionario flags are loaded without reference to Cd_Funcionario or
                    ' Nm_Funcionario. A NULL Cd_Funcionario does not change how these four are
                    ' filled.
                    Me.FlCFuncionarioA = reader("FlCFuncionario_A")
                Else
                    Me.FlCFuncionarioA = String.Empty
                End If

                'FlCFuncionario_C
                If reader("FlCFuncionario_C") IsNot DBNull.Value Then
                    Me.FlCFuncionarioC = reader("FlCFuncionario_C")
                Else
                    Me.FlCFuncionarioC = String.Empty
                End If

                'FlCFuncionario_E
                If reader("FlCFuncionario_E") IsNot DBNull.Value Then
                    Me.FlCFuncionarioE = reader("FlCFuncionario_E")
                Else
                    Me.FlCFuncionarioE = String.Empty
                End If

                'FlCFuncionario_I
                If reader("FlCFuncionario_I") IsNot DBNull.Value Then
                    Me.FlCFuncionarioI = reader("FlCFuncionario_I")
                Else
                    Me.FlCFuncionarioI = String.Empty
                End If

                'FlCLiberarLimiteCreditoAcimaValorPadrao_I
                If reader("FlCLiberarLimiteCreditoAcimaValorPadrao_I") IsNot DBNull.Value Then
                    ' FlCLiberarLimiteCreditoAcimaValorPadrao_I is loaded on its own. Nothing in
                    ' this method ties it to Ic_DefinirLimiteCredito or to the Tx_ limits read
                    ' further down.
                    Me.FlCLiberarLimiteCreditoAcimaValorPadraoI = reader("FlCLiberarLimiteCreditoAcimaValorPadrao_I")
                Else
                    Me.FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
                End If

                'FlCPonVen_A
                If reader("FlCPonVen_A") IsNot DBNull.Value Then
                    Me.FlCPonVenA = reader("FlCPonVen_A")
                Else
                    Me.FlCPonVenA = String.Empty
                End If

                'FlCPonVen_C
                If reader("FlCPonVen_C") IsNot DBNull.Value Then
                    Me.FlCPonVenC = reader("FlCPonVen_C")
                Else
                    Me.FlCPonVenC = String.Empty
                End If

                'FlCPonVen_E
                If reader("FlCPonVen_E") IsNot DBNull.Value Then
                    Me.FlCPonVenE = reader("FlCPonVen_E")
                Else
                    Me.FlCPonVenE = String.Empty
                End If

                'FlCPonVen_I
                If reader("FlCPonVen_I") IsNot DBNull.Value Then
                    Me.FlCPonVenI = reader("FlCPonVen_I")
                Else
                    Me.FlCPonVenI = String.Empty
                End If

                'FlCProdutos_A
                If reader("FlCProdutos_A") IsNot DBNull.Value Then
                    Me.FlCProdutosA = reader("FlCProdutos_A")
                Else
                    Me.FlCProdutosA = String.Empty
                End If

                'FlCProdutos_C
                If reader("FlCProdutos_C") IsNot DBNull.Value Then
                    Me.FlCProdutosC = reader("FlCProdutos_C")
                Else
                    Me.FlCProdutosC = String.Empty
                End If

                'FlCProdutos_E
                If reader("FlCProdutos_E") IsNot DBNull.Value Then
                    Me.FlCProdutosE = reader("FlCProdutos_E")
                Else
                    Me.FlCProdutosE = String.Empty
                End If

                'FlCProdutos_I
                If reader("FlCProdutos_I") IsNot DBNull.Value Then
                    Me.FlCProdutosI = reader("FlCProdutos_I")
                Else
                    Me.FlCProdutosI = String.Empty
                End If

                'FlCSecoes_A
                If reader("FlCSecoes_A") IsNot DBNull.Value Then
                    Me.FlCSecoesA = reader("FlCSecoes_A")
                Else
                    Me.FlCSecoesA = String.Empty
                End If

                'FlCSecoes_C
                If reader("FlCSecoes_C") IsNot DBNull.Value Then
                    Me.FlCSecoesC = reader("FlCSecoes_C")
                Else
                    Me.FlCSecoesC = String.Empty
                End If

                'FlCSecoes_E
                If reader("FlCSecoes_E") IsNot DBNull.Value Then
                    Me.FlCSecoesE = reader("FlCSecoes_E")
                Else
                    Me.FlCSecoesE = String.Empty
                End If

                'FlCSecoes_I
                If reader("FlCSecoes_I") IsNot DBNull.Value Then
                    Me.FlCSecoesI = reader("FlCSecoes_I")
                Else
                    Me.FlCSecoesI = String.Empty
                End If

                'FlCUsuarios_A
                If reader("FlCUsuarios_A") IsNot DBNull.Value Then
                    Me.FlCUsuariosA = reader("FlCUsuarios_A")
                Else
                    Me.FlCUsuariosA = String.Empty
                End If

                'FlCUsuarios_C
                If reader("FlCUsuarios_C") IsNot DBNull.Value Then
                    Me.FlCUsuariosC = reader("FlCUsuarios_C")
                Else
                    Me.FlCUsuariosC = String.Empty
                End If

                'FlCUsuarios_E
                If reader("FlCUsuarios_E") IsNot DBNull.Value Then
                    Me.FlCUsuariosE = reader("FlCUsuarios_E")
                Else
                    Me.FlCUsuariosE = String.Empty
                End If

                'FlCUsuarios_I
                If reader("FlCUsuarios_I") IsNot DBNull.Value Then
                    Me.FlCUsuariosI = reader("FlCUsuarios_I")
                Else
                    Me.FlCUsuariosI = String.Empty
                End If

                'FlCVeiculos_A
                If reader("FlCVeiculos_A") IsNot DBNull.Value Then
                    Me.FlCVeiculosA = reader("FlCVeiculos_A")
                Else
                    Me.FlCVeiculosA = String.Empty
                End If

                'FlCVeiculos_C
                If reader("FlCVeiculos_C") IsNot DBNull.Value Then
                    Me.FlCVeiculosC = reader("FlCVeiculos_C")
                Else
                    Me.FlCVeiculosC = String.Empty
                End If

                'FlCVeiculos_E
                If reader("FlCVeiculos_E") IsNot DBNull.Value Then
                    Me.FlCVeiculosE = reader("FlCVeiculos_E")
                Else
                    Me.FlCVeiculosE = String.Empty
                End If

                'FlCVeiculos_I
                If reader("FlCVeiculos_I") IsNot DBNull.Value Then
                    Me.FlCVeiculosI = reader("FlCVeiculos_I")
                Else
                    Me.FlCVeiculosI = String.Empty
                End If

                'FlEFaturamento_U
                If reader("FlEFaturamento_U") IsNot DBNull.Value Then
                    Me.FlEFaturamentoU = reader("FlEFaturamento_U")
                Else
                    Me.FlEFaturamentoU = String.Empty
                End If

                'FlEFecDiario_A
                If reader("FlEFecDiario_A") IsNot DBNull.Value Then
                    Me.FlEFecDiarioA = reader("FlEFecDiario_A")
                Else
                    Me.FlEFecDiarioA = String.Empty
                End If

                'FlEFecDiario_C
                If reader("FlEFecDiario_C") IsNot DBNull.Value Then
                    Me.FlEFecDiarioC = reader("FlEFecDiario_C")
                Else
                    Me.FlEFecDiarioC = String.Empty
                End If

                'FlEFecDiario_E
                If reader("FlEFecDiario_E") IsNot DBNull.Value Then
                    Me.FlEFecDiarioE = reader("FlEFecDiario_E")
                Else
                    Me.FlEFecDiarioE = String.Empty
                End If

                'FlEFecDiario_I
                If reader("FlEFecDiario_I") IsNot DBNull.Value Then
                    Me.FlEFecDiarioI = reader("FlEFecDiario_I")
                Else
                    Me.FlEFecDiarioI = String.Empty
                End If

                'FlmCaixaConferencia_U
                If reader("FlmCaixaConferencia_U") IsNot DBNull.Value Then
                    Me.FlmCaixaConferenciaU = reader("FlmCaixaConferencia_U")
                Else
                    Me.FlmCaixaConferenciaU = String.Empty
                End If

                'FlMCobrancas_A
                If reader("FlMCobrancas_A") IsNot DBNull.Value Then
                    Me.FlMCobrancasA = reader("FlMCobrancas_A")
                Else
                    Me.FlMCobrancasA = String.Empty
                End If

                'FlMCobrancas_C
                If reader("FlMCobrancas_C") IsNot DBNull.Value Then
                    Me.FlMCobrancasC = reader("FlMCobrancas_C")
                Else
                    Me.FlMCobrancasC = String.Empty
                End If

                'FlMCobrancas_E
                If reader("FlMCobrancas_E") IsNot DBNull.Value Then
                    Me.FlMCobrancasE = reader("FlMCobrancas_E")
                Else
                    Me.FlMCobrancasE = String.Empty
                End If

                'FlMCobrancas_I
                If reader("FlMCobrancas_I") IsNot DBNull.Value Then
                    Me.FlMCobrancasI = reader("FlMCobrancas_I")
                Else
                    Me.FlMCobrancasI = String.Empty
                End If

                'FlMColetaDeSangria_A
                If reader("FlMColetaDeSangria_A") IsNot DBNull.Value Then
                    ' FlMColetaDeSangria and FlMConferenciaDeColetaDeSangria below are separate
                    ' sets of four with separate properties, and a NULL in one set leaves the
                    ' other untouched.
                    Me.FlMColetaDeSangriaA = reader("FlMColetaDeSangria_A")
                Else
                    Me.FlMColetaDeSangriaA = String.Empty
                End If

                'FlMColetaDeSangria_C
                If reader("FlMColetaDeSangria_C") IsNot DBNull.Value Then
                    Me.FlMColetaDeSangriaC = reader("FlMColetaDeSangria_C")
                Else
                    Me.FlMColetaDeSangriaC = String.Empty
                End If

                'FlMColetaDeSangria_E
                If reader("FlMColetaDeSangria_E") IsNot DBNull.Value Then
                    Me.FlMColetaDeSangriaE = reader("FlMColetaDeSangria_E")
                Else
                    Me.FlMColetaDeSangriaE = String.Empty
                End If

                'FlMColetaDeSangria_I
                If reader("FlMColetaDeSangria_I") IsNot DBNull.Value Then
                    Me.FlMColetaDeSangriaI = reader("FlMColetaDeSangria_I")
                Else
                    Me.FlMColetaDeSangriaI = String.Empty
                End If

                'FlMConCor_A
                If reader("FlMConCor_A") IsNot DBNull.Value Then
                    Me.FlMConCorA = reader("FlMConCor_A")
                Else
                    Me.FlMConCorA = String.Empty
                End If

                'FlMConCor_C
                If reader("FlMConCor_C") IsNot DBNull.Value Then
                    Me.FlMConCorC = reader("FlMConCor_C")
                Else
                    Me.FlMConCorC = String.Empty
                End If

                'FlMConCor_E
                If reader("FlMConCor_E") IsNot DBNull.Value Then
                    Me.FlMConCorE = reader("FlMConCor_E")
                Else
                    Me.FlMConCorE = String.Empty
                End If

                'FlMConCor_I
                If reader("FlMConCor_I") IsNot DBNull.Value Then
                    Me.FlMConCorI = reader("FlMConCor_I")
                Else
                    Me.FlMConCorI = String.Empty
                End If

                'FlMConferenciaDeColetaDeSangria_A
                If reader("FlMConferenciaDeColetaDeSangria_A") IsNot DBNull.Value Then
                    Me.FlMConferenciaDeColetaDeSangriaA = reader("FlMConferenciaDeColetaDeSangria_A")
                Else
                    Me.FlMConferenciaDeColetaDeSangriaA = String.Empty
                End If

                'FlMConferenciaDeColetaDeSangria_C
                If reader("FlMConferenciaDeColetaDeSangria_C") IsNot DBNull.Value Then
                    Me.FlMConferenciaDeColetaDeSangriaC = reader("FlMConferenciaDeColetaDeSangria_C")
                Else
                    Me.FlMConferenciaDeColetaDeSangriaC = String.Empty
                End If

                'FlMConferenciaDeColetaDeSangria_E
                If reader("FlMConferenciaDeColetaDeSangria_E") IsNot DBNull.Value Then
                    Me.FlMConferenciaDeColetaDeSangriaE = reader("FlMConferenciaDeColetaDeSangria_E")
                Else
                    Me.FlMConferenciaDeColetaDeSangriaE = String.Empty
                End If

                'FlMConferenciaDeColetaDeSangria_I
                If reader("FlMConferenciaDeColetaDeSangria_I") IsNot DBNull.Value Then
                    Me.FlMConferenciaDeColetaDeSangriaI = reader("FlMConferenciaDeColetaDeSangria_I")
                Else
                    Me.FlMConferenciaDeColetaDeSangriaI = String.Empty
                End If

                'FlMConPag_A
                If reader("FlMConPag_A") IsNot DBNull.Value Then
                    Me.FlMConPagA = reader("FlMConPag_A")
                Else
                    Me.FlMConPagA = String.Empty
                End If

                'FlMConPag_C
                If reader("FlMConPag_C") IsNot DBNull.Value Then
                    Me.FlMConPagC = reader("FlMConPag_C")
                Else
                    Me.FlMConPagC = String.Empty
                End If

                'FlMConPag_E
                If reader("FlMConPag_E") IsNot DBNull.Value Then
                    Me.FlMConPagE = reader("FlMConPag_E")
                Else
                    Me.FlMConPagE = String.Empty
                End If

                'FlMConPag_I
                If reader("FlMConPag_I") IsNot DBNull.Value Then
                    Me.FlMConPagI = reader("FlMConPag_I")
                Else
                    Me.FlMConPagI = String.Empty
                End If

                'FlMContasAPagar_A
                If reader("FlMContasAPagar_A") IsNot DBNull.Value Then
                    Me.FlMContasAPagarA = reader("FlMContasAPagar_A")
                Else
                    Me.FlMContasAPagarA = String.Empty
                End If

                'FlMContasAPagar_C
                If reader("FlMContasAPagar_C") IsNot DBNull.Value Then
                    Me.FlMContasAPagarC = reader("FlMContasAPagar_C")
                Else
                    Me.FlMContasAPagarC = String.Empty
                End If

                'FlMContasAPagar_E
                If reader("FlMContasAPagar_E") IsNot DBNull.Value Then
                    Me.FlMContasAPagarE = reader("FlMContasAPagar_E")
                Else
                    Me.FlMContasAPagarE = String.Empty
                End If

                'FlMContasAPagar_I
                If reader("FlMContasAPagar_I") IsNot DBNull.Value Then
                    Me.FlMContasAPagarI = reader("FlMContasAPagar_I")
                Else
                    Me.FlMContasAPagarI = String.Empty
                End If

                'FlMContasReceberLibJuros_I
                If reader("FlMContasReceberLibJuros_I") IsNot DBNull.Value Then
                    Me.FlMContasReceberLibJurosI = reader("FlMContasReceberLibJuros_I")
                Else
                    Me.FlMContasReceberLibJurosI = String.Empty
                End If

                'FlMCupomFiscal_A
                If reader("FlMCupomFiscal_A") IsNot DBNull.Value Then
                    Me.FlMCupomFiscalA = reader("FlMCupomFiscal_A")
                Else
                    Me.FlMCupomFiscalA = String.Empty
                End If

                'FlMCupomFiscal_C
                If reader("FlMCupomFiscal_C") IsNot DBNull.Value Then
                    Me.FlMCupomFiscalC = reader("FlMCupomFiscal_C")
                Else
                    Me.FlMCupomFiscalC = String.Empty
                End If

                'FlMCupomFiscal_E
                If reader("FlMCupomFiscal_E") IsNot DBNull.Value Then
                    Me.FlMCupomFiscalE = reader("FlMCupomFiscal_E")
                Else
                    Me.FlMCupomFiscalE = String.Empty
                End If

                'FlMCupomFiscal_I
                If reader("FlMCupomFiscal_I") IsNot DBNull.Value Then
                    Me.FlMCupomFiscalI = reader("FlMCupomFiscal_I")
                Else
                    Me.FlMCupomFiscalI = String.Empty
                End If

                'FlMDespesas_A
                If reader("FlMDespesas_A") IsNot DBNull.Value Then
                    Me.FlMDespesasA = reader("FlMDespesas_A")
                Else
                    Me.FlMDespesasA = String.Empty
                End If

                'FlMDespesas_C
                If reader("FlMDespesas_C") IsNot DBNull.Value Then
                    Me.FlMDespesasC = reader("FlMDespesas_C")
                Else
                    Me.FlMDespesasC = String.Empty
                End If

                'FlMDespesas_E
                If reader("FlMDespesas_E") IsNot DBNull.Value Then
                    Me.FlMDespesasE = reader("FlMDespesas_E")
                Else
                    Me.FlMDespesasE = String.Empty
                End If

                'FlMDespesas_I
                If reader("FlMDespesas_I") IsNot DBNull.Value Then
                    Me.FlMDespesasI = reader("FlMDespesas_I")
                Else
                    Me.FlMDespesasI = String.Empty
                End If

                'FlMEmprestimo_A
                If reader("FlMEmprestimo_A") IsNot DBNull.Value Then
                    Me.FlMEmprestimoA = reader("FlMEmprestimo_A")
                Else
                    Me.FlMEmprestimoA = String.Empty
                End If

                'FlMEmprestimo_C
                If reader("FlMEmprestimo_C") IsNot DBNull.Value Then
                    Me.FlMEmprestimoC = reader("FlMEmprestimo_C")
                Else
                    Me.FlMEmprestimoC = String.Empty
                End If

                'FlMEmprestimo_E
                If reader("FlMEmprestimo_E") IsNot DBNull.Value Then
                    Me.FlMEmprestimoE = reader("FlMEmprestimo_E")
                Else
                    Me.FlMEmprestimoE = String.Empty
                End If

                'FlMEmprestimo_I
                If reader("FlMEmprestimo_I") IsNot DBNull.Value Then
                    Me.FlMEmprestimoI = reader("FlMEmprestimo_I")
                Else
                    Me.FlMEmprestimoI = String.Empty
                End If

                'FlMFecCai_A
                If reader("FlMFecCai_A") IsNot DBNull.Value Then
                    Me.FlMFecCaiA = reader("FlMFecCai_A")
                Else
                    Me.FlMFecCaiA = String.Empty
                End If

                'FlMFecCai_C
                If reader("FlMFecCai_C") IsNot DBNull.Value Then
                    Me.FlMFecCaiC = reader("FlMFecCai_C")
                Else
                    Me.FlMFecCaiC = String.Empty
                End If

                'FlMFecCai_E
                If reader("FlMFecCai_E") IsNot DBNull.Value Then
                    Me.FlMFecCaiE = reader("FlMFecCai_E")
                Else
                    Me.FlMFecCaiE = String.Empty
                End If

                'FlMFecCai_I
                If reader("FlMFecCai_I") IsNot DBNull.Value Then
                    Me.FlMFecCaiI = reader("FlMFecCai_I")
                Else
                    Me.FlMFecCaiI = String.Empty
                End If

                'FlMInventarioDeEstoque_A
                If reader("FlMInventarioDeEstoque_A") IsNot DBNull.Value Then
                    Me.FlMInventarioDeEstoqueA = reader("FlMInventarioDeEstoque_A")
                Else
                    Me.FlMInventarioDeEstoqueA = String.Empty
                End If

                'FlMInventarioDeEstoque_C
                If reader("FlMInventarioDeEstoque_C") IsNot DBNull.Value Then
                    Me.FlMInventarioDeEstoqueC = reader("FlMInventarioDeEstoque_C")
                Else
                    Me.FlMInventarioDeEstoqueC = String.Empty
                End If

                'FlMInventarioDeEstoque_E
                If reader("FlMInventarioDeEstoque_E") IsNot DBNull.Value Then
                    Me.FlMInventarioDeEstoqueE = reader("FlMInventarioDeEstoque_E")
                Else
                    Me.FlMInventarioDeEstoqueE = String.Empty
                End If

                'FlMInventarioDeEstoque_I
                If reader("FlMInventarioDeEstoque_I") IsNot DBNull.Value Then
                    Me.FlMInventarioDeEstoqueI = reader("FlMInventarioDeEstoque_I")
                Else
                    Me.FlMInventarioDeEstoqueI = String.Empty
                End If

                'FlMLanBan_A
                If reader("FlMLanBan_A") IsNot DBNull.Value Then
                    Me.FlMLanBanA = reader("FlMLanBan_A")
                Else
                    Me.FlMLanBanA = String.Empty
                End If

                'FlMLanBan_C
                If reader("FlMLanBan_C") IsNot DBNull.Value Then
                    Me.FlMLanBanC = reader("FlMLanBan_C")
                Else
                    Me.FlMLanBanC = String.Empty
                End If

                'FlMLanBan_E
                If reader("FlMLanBan_E") IsNot DBNull.Value Then
                    Me.FlMLanBanE = reader("FlMLanBan_E")
                Else
                    Me.FlMLanBanE = String.Empty
                End If

                'FlMLanBan_I
                If reader("FlMLanBan_I") IsNot DBNull.Value Then
                    Me.FlMLanBanI = reader("FlMLanBan_I")
                Else
                    Me.FlMLanBanI = String.Empty
                End If

                'FlMLiberarChequeRestricao
                If reader("FlMLiberarChequeRestricao") IsNot DBNull.Value Then
                    ' This column has no suffix, so the property name matches the column name
                    ' exactly.
                    Me.FlMLiberarChequeRestricao = reader("FlMLiberarChequeRestricao")
                Else
                    Me.FlMLiberarChequeRestricao = String.Empty
                End If

                'FlMNotaEntrada_A
                If reader("FlMNotaEntrada_A") IsNot DBNull.Value Then
                    Me.FlMNotaEntradaA = reader("FlMNotaEntrada_A")
                Else
                    Me.FlMNotaEntradaA = String.Empty
                End If

                'FlMNotaEntrada_C
                If reader("FlMNotaEntrada_C") IsNot DBNull.Value Then
                    Me.FlMNotaEntradaC = reader("FlMNotaEntrada_C")
                Else
                    Me.FlMNotaEntradaC = String.Empty
                End If

                'FlMNotaEntrada_E
                If reader("FlMNotaEntrada_E") IsNot DBNull.Value Then
                    Me.FlMNotaEntradaE = reader("FlMNotaEntrada_E")
                Else
                    Me.FlMNotaEntradaE = String.Empty
                End If

                'FlMNotaEntrada_I
                If reader("FlMNotaEntrada_I") IsNot DBNull.Value Then
                    Me.FlMNotaEntradaI = reader("FlMNotaEntrada_I")
                Else
                    Me.FlMNotaEntradaI = String.Empty
                End If

                'FlMNotaSaida_A
                If reader("FlMNotaSaida_A") IsNot DBNull.Value Then
                    Me.FlMNotaSaidaA = reader("FlMNotaSaida_A")
                Else
                    Me.FlMNotaSaidaA = String.Empty
                End If

                'FlMNotaSaida_C
                If reader("FlMNotaSaida_C") IsNot DBNull.Value Then
                    Me.FlMNotaSaidaC = reader("FlMNotaSaida_C")
                Else
                    Me.FlMNotaSaidaC = String.Empty
                End If

                'FlMNotaSaida_E
                If reader("FlMNotaSaida_E") IsNot DBNull.Value Then
                    Me.FlMNotaSaidaE = reader("FlMNotaSaida_E")
                Else
                    Me.FlMNotaSaidaE = String.Empty
                End If

                'FlMNotaSaida_I
                If reader("FlMNotaSaida_I") IsNot DBNull.Value Then
                    Me.FlMNotaSaidaI = reader("FlMNotaSaida_I")
                Else
                    Me.FlMNotaSaidaI = String.Empty
                End If

                'FlMOS_A
                If reader("FlMOS_A") IsNot DBNull.Value Then
                    ' The property name FlMOSA joins the stem FlMOS and the suffix A with nothing
                    ' between them. The same joining gives FlMOSC, FlMOSE and FlMOSI.
                    Me.FlMOSA = reader("FlMOS_A")
                Else
                    Me.FlMOSA = String.Empty
                End If

                'FlMOS_C
                If reader("FlMOS_C") IsNot DBNull.Value Then
                    Me.FlMOSC = reader("FlMOS_C")
                Else
                    Me.FlMOSC = String.Empty
                End If

                'FlMOS_E
                If reader("FlMOS_E") IsNot DBNull.Value Then
                    Me.FlMOSE = reader("FlMOS_E")
                Else
                    Me.FlMOSE = String.Empty
                End If

                'FlMOS_I
                If reader("FlMOS_I") IsNot DBNull.Value Then
                    Me.FlMOSI = reader("FlMOS_I")
                Else
                    Me.FlMOSI = String.Empty
                End If

                'FlMPagamentos_I
                If reader("FlMPagamentos_I") IsNot DBNull.Value Then
                    Me.FlMPagamentosI = reader("FlMPagamentos_I")
                Else
                    Me.FlMPagamentosI = String.Empty
                End If

                'FlMPermitidoAfericoes
                If reader("FlMPermitidoAfericoes") IsNot DBNull.Value Then
                    ' Unlike the flags around it, a NULL here becomes the number 0, not an empty
                    ' string. The property must accept an Integer default.
                    Me.FlMPermitidoAfericoes = reader("FlMPermitidoAfericoes")
                Else
                    ' If FlMPermitidoAfericoes is declared as String, Visual Basic turns this 0
                    ' into the text "0", so a NULL loads as a non-empty value. The similarly named
                    ' FlPermitidoRelAfericoes loads a NULL as an empty string instead.
                    Me.FlMPermitidoAfericoes = 0
                End If

                'FlMPosFin_I
                If reader("FlMPosFin_I") IsNot DBNull.Value Then
                    Me.FlMPosFinI = reader("FlMPosFin_I")
                Else
                    Me.FlMPosFinI = String.Empty
                End If

                'FlMTraEst_A
                If reader("FlMTraEst_A") IsNot DBNull.Value Then
                    Me.FlMTraEstA = reader("FlMTraEst_A")
                Else
                    Me.FlMTraEstA = String.Empty
                End If

                'FlMTraEst_C
                If reader("FlMTraEst_C") IsNot DBNull.Value Then
                    Me.FlMTraEstC = reader("FlMTraEst_C")
                Else
                    Me.FlMTraEstC = String.Empty
                End If

                'FlMTraEst_E
                If reader("FlMTraEst_E") IsNot DBNull.Value Then
                    Me.FlMTraEstE = reader("FlMTraEst_E")
                Else
                    Me.FlMTraEstE = String.Empty
                End If

                'FlMTraEst_I
                If reader("FlMTraEst_I") IsNot DBNull.Value Then
                    Me.FlMTraEstI = reader("FlMTraEst_I")
                Else
                    Me.FlMTraEstI = String.Empty
                End If

                'FlPermitidoRelAbastecimentos
                If reader("FlPermitidoRelAbastecimentos") IsNot DBNull.Value Then
                    ' The FlPermitidoRel columns have no suffix, and each maps to a property of
                    ' the identical name. A NULL becomes an empty string.
                    Me.FlPermitidoRelAbastecimentos = reader("FlPermitidoRelAbastecimentos")
                Else
                    Me.FlPermitidoRelAbastecimentos = String.Empty
                End If

                'FlPermitidoRelAfericoes
                If reader("FlPermitidoRelAfericoes") IsNot DBNull.Value Then
                    Me.FlPermitidoRelAfericoes = reader("FlPermitidoRelAfericoes")
                Else
                    Me.FlPermitidoRelAfericoes = String.Empty
                End If

                'FlPermitidoRelCaixaGeral
                If reader("FlPermitidoRelCaixaGeral") IsNot DBNull.Value Then
                    ' The FlPermitidoRel run holds 31 unsuffixed columns, from
                    ' FlPermitidoRelAbastecimentos to FlPermitidoRelVendas, and each is copied the
                    ' same way. None of them defaults to 0 the way FlMPermitidoAfericoes does.
                    Me.FlPermitidoRelCaixaGeral = reader("FlPermitidoRelCaixaGeral")
                Else
                    Me.FlPermitidoRelCaixaGeral = String.Empty
                End If

                'FlPermitidoRelCaixasVendasRecebimentos
                If reader("FlPermitidoRelCaixasVendasRecebimentos") IsNot DBNull.Value Then
                    Me.FlPermitidoRelCaixasVendasRecebimentos = reader("FlPermitidoRelCaixasVendasRecebimentos")
                Else
                    Me.FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                End If

                'FlPermitidoRelCapitalDeGiro
                If reader("FlPermitidoRelCapitalDeGiro") IsNot DBNull.Value Then
                    Me.FlPermitidoRelCapitalDeGiro = reader("FlPermitidoRelCapitalDeGiro")
                Else
                    Me.FlPermitidoRelCapitalDeGiro = String.Empty
                End If

                'FlPermitidoRelCheques
                If reader("FlPermitidoRelCheques") IsNot DBNull.Value Then
                    Me.FlPermitidoRelCheques = reader("FlPermitidoRelCheques")
                Else
                    Me.FlPermitidoRelCheques = String.Empty
                End If

                'FlPermitidoRelClientes
                If reader("FlPermitidoRelClientes") IsNot DBNull.Value Then
                    Me.FlPermitidoRelClientes = reader("FlPermitidoRelClientes")
                Else
                    Me.FlPermitidoRelClientes = String.Empty
                End If

                'FlPermitidoRelCompras
                If reader("FlPermitidoRelCompras") IsNot DBNull.Value Then
                    Me.FlPermitidoRelCompras = reader("FlPermitidoRelCompras")
                Else
                    Me.FlPermitidoRelCompras = String.Empty
                End If

                'FlPermitidoRelConciliacaoDosTanques
                If reader("FlPermitidoRelConciliacaoDosTanques") IsNot DBNull.Value Then
                    Me.FlPermitidoRelConciliacaoDosTanques = reader("FlPermitidoRelConciliacaoDosTanques")
                Else
                    Me.FlPermitidoRelConciliacaoDosTanques = String.Empty
                End If

                'FlPermitidoRelContasAPagar
                If reader("FlPermitidoRelContasAPagar") IsNot DBNull.Value Then
                    Me.FlPermitidoRelContasAPagar = reader("FlPermitidoRelContasAPagar")
                Else
                    Me.FlPermitidoRelContasAPagar = String.Empty
                End If

                'FlPermitidoRelContasAReceber
                If reader("FlPermitidoRelContasAReceber") IsNot DBNull.Value Then
                    Me.FlPermitidoRelContasAReceber = reader("FlPermitidoRelContasAReceber")
                Else
                    Me.FlPermitidoRelContasAReceber = String.Empty
                End If

                'FlPermitidoRelControleDeentradas
                If reader("FlPermitidoRelControleDeentradas") IsNot DBNull.Value Then
                    ' The lower-case e in Deentradas appears in both the column string and the
                    ' property name. The property's spelling does not matter to Visual Basic, but
                    ' the column string is what the reader looks up, so it must stay as the query
                    ' names the column.
                    Me.FlPermitidoRelControleDeentradas = reader("FlPermitidoRelControleDeentradas")
                Else
                    Me.FlPermitidoRelControleDeentradas = String.Empty
                End If

                'FlPermitidoRelCuponsFiscais
                If reader("FlPermitidoRelCuponsFiscais") IsNot DBNull.Value Then
                    Me.FlPermitidoRelCuponsFiscais = reader("FlPermitidoRelCuponsFiscais")
                Else
                    Me.FlPermitidoRelCuponsFiscais = String.Empty
                End If

                'FlPermitidoRelDespesas
                If reader("FlPermitidoRelDespesas") IsNot DBNull.Value Then
                    Me.FlPermitidoRelDespesas = reader("FlPermitidoRelDespesas")
                Else
                    Me.FlPermitidoRelDespesas = String.Empty
                End If

                'FlPermitidoRelEstoque
                If reader("FlPermitidoRelEstoque") IsNot DBNull.Value Then
                    ' FlPermitidoRelEstoque and FlPermitidoRelEstoqueDeCombustiveis below are
                    ' looked up by their full names, so the shorter name never matches the longer
                    ' column and each needs its own block.
                    Me.FlPermitidoRelEstoque = reader("FlPermitidoRelEstoque")
                Else
                    Me.FlPermitidoRelEstoque = String.Empty
                End If

                'FlPermitidoRelEstoqueDeCombustiveis
                If reader("FlPermitidoRelEstoqueDeCombustiveis") IsNot DBNull.Value Then
                    Me.FlPermitidoRelEstoqueDeCombustiveis = reader("FlPermitidoRelEstoqueDeCombustiveis")
                Else
                    Me.FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                End If

                'FlPermitidoRelFaturamento
                If reader("FlPermitidoRelFaturamento") IsNot DBNull.Value Then
                    Me.FlPermitidoRelFaturamento = reader("FlPermitidoRelFaturamento")
                Else
                    Me.FlPermitidoRelFaturamento = String.Empty
                End If

                'FlPermitidoRelHistoricoPrecosCombustiveis
                If reader("FlPermitidoRelHistoricoPrecosCombustiveis") IsNot DBNull.Value Then
                    Me.FlPermitidoRelHistoricoPrecosCombustiveis = reader("FlPermitidoRelHistoricoPrecosCombustiveis")
                Else
                    Me.FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                End If

                'FlPermitidoRelInadimplencia
                If reader("FlPermitidoRelInadimplencia") IsNot DBNull.Value Then
                    Me.FlPermitidoRelInadimplencia = reader("FlPermitidoRelInadimplencia")
                Else
                    Me.FlPermitidoRelInadimplencia = String.Empty
                End If

                'FlPermitidoRelLMC
                If reader("FlPermitidoRelLMC") IsNot DBNull.Value Then
                    Me.FlPermitidoRelLMC = reader("FlPermitidoRelLMC")
                Else
                    Me.FlPermitidoRelLMC = String.Empty
                End If

                'FlPermitidoRelMovimentoDeCombustiveis
                If reader("FlPermitidoRelMovimentoDeCombustiveis") IsNot DBNull.Value Then
                    Me.FlPermitidoRelMovimentoDeCombustiveis = reader("FlPermitidoRelMovimentoDeCombustiveis")
                Else
                    Me.FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                End If

                'FlPermitidoRelNotasDeEntrada
                If reader("FlPermitidoRelNotasDeEntrada") IsNot DBNull.Value Then
                    Me.FlPermitidoRelNotasDeEntrada = reader("FlPermitidoRelNotasDeEntrada")
                Else
                    Me.FlPermitidoRelNotasDeEntrada = String.Empty
                End If

                'FlPermitidoRelNotasDeSaida
                If reader("FlPermitidoRelNotasDeSaida") IsNot DBNull.Value Then
                    Me.FlPermitidoRelNotasDeSaida = reader("FlPermitidoRelNotasDeSaida")
                Else
                    Me.FlPermitidoRelNotasDeSaida = String.Empty
                End If

                'FlPermitidoRelPagamentos
                If reader("FlPermitidoRelPagamentos") IsNot DBNull.Value Then
                    Me.FlPermitidoRelPagamentos = reader("FlPermitidoRelPagamentos")
                Else
                    Me.FlPermitidoRelPagamentos = String.Empty
                End If

                'FlPermitidoRelPrecoNegociado
                If reader("FlPermitidoRelPrecoNegociado") IsNot DBNull.Value Then
                    Me.FlPermitidoRelPrecoNegociado = reader("FlPermitidoRelPrecoNegociado")
                Else
                    Me.FlPermitidoRelPrecoNegociado = String.Empty
                End If

                'FlPermitidoRelPrecos
                If reader("FlPermitidoRelPrecos") IsNot DBNull.Value Then
                    Me.FlPermitidoRelPrecos = reader("FlPermitidoRelPrecos")
                Else
                    Me.FlPermitidoRelPrecos = String.Empty
                End If

                'FlPermitidoRelPrecoVendaMargem
                If reader("FlPermitidoRelPrecoVendaMargem") IsNot DBNull.Value Then
                    Me.FlPermitidoRelPrecoVendaMargem = reader("FlPermitidoRelPrecoVendaMargem")
                Else
                    Me.FlPermitidoRelPrecoVendaMargem = String.Empty
                End If

                'FlPermitidoRelRecebimentoVendas
                If reader("FlPermitidoRelRecebimentoVendas") IsNot DBNull.Value Then
                    Me.FlPermitidoRelRecebimentoVendas = reader("FlPermitidoRelRecebimentoVendas")
                Else
                    Me.FlPermitidoRelRecebimentoVendas = String.Empty
                End If

                'FlPermitidoRelSugestaoDeCompra
                If reader("FlPermitidoRelSugestaoDeCompra") IsNot DBNull.Value Then
                    Me.FlPermitidoRelSugestaoDeCompra = reader("FlPermitidoRelSugestaoDeCompra")
                Else
                    Me.FlPermitidoRelSugestaoDeCompra = String.Empty
                End If

                'FlPermitidoRelVeiculos
                If reader("FlPermitidoRelVeiculos") IsNot DBNull.Value Then
                    Me.FlPermitidoRelVeiculos = reader("FlPermitidoRelVeiculos")
                Else
                    Me.FlPermitidoRelVeiculos = String.Empty
                End If

                'FlPermitidoRelVendas
                If reader("FlPermitidoRelVendas") IsNot DBNull.Value Then
                    Me.FlPermitidoRelVendas = reader("FlPermitidoRelVendas")
                Else
                    Me.FlPermitidoRelVendas = String.Empty
                End If

                'FlRBalancete_I
                If reader("FlRBalancete_I") IsNot DBNull.Value Then
                    ' FlRBalancete_I is the only column with an FlR prefix. The Ic_ blocks start
                    ' right after it.
                    Me.FlRBalanceteI = reader("FlRBalancete_I")
                Else
                    Me.FlRBalanceteI = String.Empty
                End If

                'Ic_AlterarCaixaGeral
                If reader("Ic_AlterarCaixaGeral") IsNot DBNull.Value Then
                    ' The Ic_ columns follow the empty-string default unless noted otherwise.
                    Me.IcAlterarCaixaGeral = reader("Ic_AlterarCaixaGeral")
                Else
                    Me.IcAlterarCaixaGeral = String.Empty
                End If

                'Ic_AlterarCartaFrete
                If reader("Ic_AlterarCartaFrete") IsNot DBNull.Value Then
                    ' CaixaGeral and CartaFrete columns come in pairs for Alterar, Consultar,
                    ' Excluir and Incluir, eight blocks in all with Ic_DefinirLimiteCredito placed
                    ' between them. Each block loads its own column.
                    Me.IcAlterarCartaFrete = reader("Ic_AlterarCartaFrete")
                Else
                    Me.IcAlterarCartaFrete = String.Empty
                End If

                'Ic_ConsultarCaixaGeral
                If reader("Ic_ConsultarCaixaGeral") IsNot DBNull.Value Then
                    Me.IcConsultarCaixaGeral = reader("Ic_ConsultarCaixaGeral")
                Else
                    Me.IcConsultarCaixaGeral = String.Empty
                End If

                'Ic_ConsultarCartaFrete
                If reader("Ic_ConsultarCartaFrete") IsNot DBNull.Value Then
                    Me.IcConsultarCartaFrete = reader("Ic_ConsultarCartaFrete")
                Else
                    Me.IcConsultarCartaFrete = String.Empty
                End If

                'Ic_DefinirLimiteCredito
                If reader("Ic_DefinirLimiteCredito") IsNot DBNull.Value Then
                    Me.IcDefinirLimiteCredito = reader("Ic_DefinirLimiteCredito")
                Else
                    Me.IcDefinirLimiteCredito = String.Empty
                End If

                'Ic_ExcluirCaixaGeral
                If reader("Ic_ExcluirCaixaGeral") IsNot DBNull.Value Then
                    Me.IcExcluirCaixaGeral = reader("Ic_ExcluirCaixaGeral")
                Else
                    Me.IcExcluirCaixaGeral = String.Empty
                End If

                'Ic_ExcluirCartaFrete
                If reader("Ic_ExcluirCartaFrete") IsNot DBNull.Value Then
                    Me.IcExcluirCartaFrete = reader("Ic_ExcluirCartaFrete")
                Else
                    Me.IcExcluirCartaFrete = String.Empty
                End If

                'Ic_IncluirCaixaGeral
                If reader("Ic_IncluirCaixaGeral") IsNot DBNull.Value Then
                    Me.IcIncluirCaixaGeral = reader("Ic_IncluirCaixaGeral")
                Else
                    Me.IcIncluirCaixaGeral = String.Empty
                End If

                'Ic_IncluirCartaFrete
                If reader("Ic_IncluirCartaFrete") IsNot DBNull.Value Then
                    Me.IcIncluirCartaFrete = reader("Ic_IncluirCartaFrete")
                Else
                    Me.IcIncluirCartaFrete = String.Empty
                End If

                'Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom
                If reader("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then
                    ' If this property is a String, a stored value is copied as text, while a NULL
                    ' gives False, which Visual Basic converts to the text "False". A NULL here
                    ' therefore does not load as an empty string.
                    Me.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = reader("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom")
                Else
                    ' The default here is False rather than an empty string, unlike the Ic_
                    ' columns next to it.
                    Me.IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                End If

                'Ic_PermitidoConciliarBanco
                If reader("Ic_PermitidoConciliarBanco") IsNot DBNull.Value Then
                    ' Conciliar and Desconciliar for Banco and CaixaGeral are four separate
                    ' columns. A NULL in one does not change the others, and nothing here checks
                    ' that a pair agrees.
                    Me.IcPermitidoConciliarBanco = reader("Ic_PermitidoConciliarBanco")
                Else
                    Me.IcPermitidoConciliarBanco = String.Empty
                End If

                'Ic_PermitidoConciliarCaixaGeral
                If reader("Ic_PermitidoConciliarCaixaGeral") IsNot DBNull.Value Then
                    Me.IcPermitidoConciliarCaixaGeral = reader("Ic_PermitidoConciliarCaixaGeral")
                Else
                    Me.IcPermitidoConciliarCaixaGeral = String.Empty
                End If

                'Ic_PermitidoCorrigirValorDasSangrias
                If reader("Ic_PermitidoCorrigirValorDasSangrias") IsNot DBNull.Value Then
                    Me.IcPermitidoCorrigirValorDasSangrias = reader("Ic_PermitidoCorrigirValorDasSangrias")
                Else
                    Me.IcPermitidoCorrigirValorDasSangrias = String.Empty
                End If

                'Ic_PermitidoDesconciliarBanco
                If reader("Ic_PermitidoDesconciliarBanco") IsNot DBNull.Value Then
                    Me.IcPermitidoDesconciliarBanco = reader("Ic_PermitidoDesconciliarBanco")
                Else
                    Me.IcPermitidoDesconciliarBanco = String.Empty
                End If

                'Ic_PermitidoDesconciliarCaixaGeral
                If reader("Ic_PermitidoDesconciliarCaixaGeral") IsNot DBNull.Value Then
                    Me.IcPermitidoDesconciliarCaixaGeral = reader("Ic_PermitidoDesconciliarCaixaGeral")
                Else
                    Me.IcPermitidoDesconciliarCaixaGeral = String.Empty
                End If

                'Ic_PermitidoVisualizarEstoqueNoInventario
                If reader("Ic_PermitidoVisualizarEstoqueNoInventario") IsNot DBNull.Value Then
                    Me.IcPermitidoVisualizarEstoqueNoInventario = reader("Ic_PermitidoVisualizarEstoqueNoInventario")
                Else
                    Me.IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                End If

                'Ic_PermitirConciliarTanques
                If reader("Ic_PermitirConciliarTanques") IsNot DBNull.Value Then
                    Me.IcPermitirConciliarTanques = reader("Ic_PermitirConciliarTanques")
                Else
                    Me.IcPermitirConciliarTanques = String.Empty
                End If

                'Ic_PermitirLancarOutrosDebitosEOutrosCreditos
                If reader("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") IsNot DBNull.Value Then
                    Me.IcPermitirLancarOutrosDebitosEOutrosCreditos = reader("Ic_PermitirLancarOutrosDebitosEOutrosCreditos")
                Else
                    Me.IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                End If

                'Ic_PermitirTransferirEmbalagem
                If reader("Ic_PermitirTransferirEmbalagem") IsNot DBNull.Value Then
                    Me.IcPermitirTransferirEmbalagem = reader("Ic_PermitirTransferirEmbalagem")
                Else
                    Me.IcPermitirTransferirEmbalagem = String.Empty
                End If

                'Ic_PermitirVerAbastecimentoOutrosNoPDV
                If reader("Ic_PermitirVerAbastecimentoOutrosNoPDV") IsNot DBNull.Value Then
                    ' If this property is a String, the 0 written for a NULL becomes the text "0".
                    ' If it is Boolean, 0 becomes False, the same value a NULL Ic_Sincronizado
                    ' gets below.
                    Me.IcPermitirVerAbastecimentoOutrosNoPDV = reader("Ic_PermitirVerAbastecimentoOutrosNoPDV")
                Else
                    ' A NULL here becomes 0. This differs both from the empty-string default of
                    ' most Ic_ columns and from the False used a few blocks above.
                    Me.IcPermitirVerAbastecimentoOutrosNoPDV = 0
                End If

                'Ic_Sincronizado
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    ' If IcSincronizado is Boolean and the column is numeric, the conversion maps
                    ' 0 to False and any other number, such as 1 or -1, to True.
                    Me.IcSincronizado = reader("Ic_Sincronizado")
                Else
                    ' A NULL sync state becomes False.
                    Me.IcSincronizado = False
                End If

                'Nm_Usuario
                If reader("Nm_Usuario") IsNot DBNull.Value Then
                    ' The user name is copied as stored, with no trimming. If the column is
                    ' fixed-length, its padding spaces stay in the property.
                    Me.NmUsuario = reader("Nm_Usuario")
                Else
                    Me.NmUsuario = String.Empty
                End If

                'No_NivelAcessoUsuario
                If reader("No_NivelAcessoUsuario") IsNot DBNull.Value Then
                    ' The stored level is copied without a range check. Any value that converts to
                    ' the property's type, a negative number included, ends up in the property.
                    Me.NoNivelAcessoUsuario = reader("No_NivelAcessoUsuario")
                Else
                    ' A NULL access level becomes 0, so after loading a stored 0 and a missing
                    ' value cannot be told apart.
                    Me.NoNivelAcessoUsuario = 0
                End If

                'Tx_MaximoDescontoCF
                If reader("Tx_MaximoDescontoCF") IsNot DBNull.Value Then
                    ' If the property is an integer type and the column holds a fraction, Visual
                    ' Basic rounds half to even during the conversion: a stored 12.5 becomes 12
                    ' and 13.5 becomes 14.
                    Me.TxMaximoDescontoCF = reader("Tx_MaximoDescontoCF")
                Else
                    ' A NULL maximum discount becomes 0, the same as a stored 0. Any check against
                    ' this limit treats the two alike.
                    Me.TxMaximoDescontoCF = 0
                End If

                'Tx_MaximoDescontoItemCF
                If reader("Tx_MaximoDescontoItemCF") IsNot DBNull.Value Then
                    ' The per-item limit is read separately from the total limit above. Nothing
                    ' here checks that one is not greater than the other.
                    Me.TxMaximoDescontoItemCF = reader("Tx_MaximoDescontoItemCF")
                Else
                    ' The per-item discount limit follows the same rule: a NULL and a stored 0
                    ' both load as 0.
                    Me.TxMaximoDescontoItemCF = 0
                End If

                'Nm_Funcionario
                If reader("Nm_Funcionario") IsNot DBNull.Value Then
                    ' The employee name comes from the same row as the user columns, so the DAL
                    ' query must return it too. A NULL becomes an empty string, which also happens
                    ' when CdFuncionario came back NULL.
                    Me.NmFuncionario = reader("Nm_Funcionario")
                Else
                    ' Cd_Funcionario is read first and Nm_Funcionario only here, each with its own
                    ' NULL test. A row can therefore leave a stored CdFuncionario next to an empty
                    ' NmFuncionario when only the name column is NULL.
                    Me.NmFuncionario = String.Empty
                End If

                'Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv
                If reader("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") IsNot DBNull.Value Then
                    Me.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = reader("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
                Else
                    Me.IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
                End If

                'FlMEntregador_C
                If reader("FlMEntregador_C") IsNot DBNull.Value Then
                    ' These four columns appear in the order C, E, I, A. Each block looks its
                    ' column up by name, so the order of the blocks need not match the query's
                    ' column order.
                    Me.FlMEntregadorC = reader("FlMEntregador_C")
                Else
                    Me.FlMEntregadorC = String.Empty
                End If

                'FlMEntregador_E
                If reader("FlMEntregador_E") IsNot DBNull.Value Then
                    Me.FlMEntregadorE = reader("FlMEntregador_E")
                Else
                    Me.FlMEntregadorE = String.Empty
                End If

                'FlMEntregador_I
                If reader("FlMEntregador_I") IsNot DBNull.Value Then
                    Me.FlMEntregadorI = reader("FlMEntregador_I")
                Else
                    Me.FlMEntregadorI = String.Empty
                End If

                'FlMEntregador_A
                If reader("FlMEntregador_A") IsNot DBNull.Value Then
                    Me.FlMEntregadorA = reader("FlMEntregador_A")
                Else
                    Me.FlMEntregadorA = String.Empty
                End If

                'Ic_AndamentoPedido
                If reader("Ic_AndamentoPedido") IsNot DBNull.Value Then
                    Me.IcAndamentoPedido = reader("Ic_AndamentoPedido")
                Else
                    Me.IcAndamentoPedido = String.Empty
                End If

                'Ic_ParametroFidelidade
                If reader("Ic_ParametroFidelidade") IsNot DBNull.Value Then
                    ' Ic_ParametroFidelidade has no suffix. The stems after it, from
                    ' Ic_RegraPontuacao through Ic_Brinde, come as six sets of four read in I, A,
                    ' C, E order.
                    Me.IcParametroFidelidade = reader("Ic_ParametroFidelidade")
                Else
                    Me.IcParametroFidelidade = String.Empty
                End If

                'Ic_RegraPontuacao_I
                If reader("Ic_RegraPontuacao_I") IsNot DBNull.Value Then
                    Me.IcRegraPontuacaoI = reader("Ic_RegraPontuacao_I")
                Else
                    Me.IcRegraPontuacaoI = String.Empty
                End If

                'Ic_RegraPontuacao_A
                If reader("Ic_RegraPontuacao_A") IsNot DBNull.Value Then
                    Me.IcRegraPontuacaoA = reader("Ic_RegraPontuacao_A")
                Else
                    Me.IcRegraPontuacaoA = String.Empty
                End If

                'Ic_RegraPontuacao_C
                If reader("Ic_RegraPontuacao_C") IsNot DBNull.Value Then
                    Me.IcRegraPontuacaoC = reader("Ic_RegraPontuacao_C")
                Else
                    Me.IcRegraPontuacaoC = String.Empty
                End If

                'Ic_RegraPontuacao_E
                If reader("Ic_RegraPontuacao_E") IsNot DBNull.Value Then
                    Me.IcRegraPontuacaoE = reader("Ic_RegraPontuacao_E")
                Else
                    Me.IcRegraPontuacaoE = String.Empty
                End If

                'Ic_ClienteFidelidade_I
                If reader("Ic_ClienteFidelidade_I") IsNot DBNull.Value Then
                    Me.IcClienteFidelidadeI = reader("Ic_ClienteFidelidade_I")
                Else
                    Me.IcClienteFidelidadeI = String.Empty
                End If

                'Ic_ClienteFidelidade_A
                If reader("Ic_ClienteFidelidade_A") IsNot DBNull.Value Then
                    Me.IcClienteFidelidadeA = reader("Ic_ClienteFidelidade_A")
                Else
                    Me.IcClienteFidelidadeA = String.Empty
                End If

                'Ic_ClienteFidelidade_C
                If reader("Ic_ClienteFidelidade_C") IsNot DBNull.Value Then
                    Me.IcClienteFidelidadeC = reader("Ic_ClienteFidelidade_C")
                Else
                    Me.IcClienteFidelidadeC = String.Empty
                End If

                'Ic_ClienteFidelidade_E
                If reader("Ic_ClienteFidelidade_E") IsNot DBNull.Value Then
                    Me.IcClienteFidelidadeE = reader("Ic_ClienteFidelidade_E")
                Else
                    Me.IcClienteFidelidadeE = String.Empty
                End If

                'Ic_EtiquetaRFID_I
                If reader("Ic_EtiquetaRFID_I") IsNot DBNull.Value Then
                    Me.IcEtiquetaRFIDI = reader("Ic_EtiquetaRFID_I")
                Else
                    Me.IcEtiquetaRFIDI = String.Empty
                End If

                'Ic_EtiquetaRFID_A
                If reader("Ic_EtiquetaRFID_A") IsNot DBNull.Value Then
                    Me.IcEtiquetaRFIDA = reader("Ic_EtiquetaRFID_A")
                Else
                    Me.IcEtiquetaRFIDA = String.Empty
                End If

                'Ic_EtiquetaRFID_C
                If reader("Ic_EtiquetaRFID_C") IsNot DBNull.Value Then
                    Me.IcEtiquetaRFIDC = reader("Ic_EtiquetaRFID_C")
                Else
                    Me.IcEtiquetaRFIDC = String.Empty
                End If

                'Ic_EtiquetaRFID_E
                If reader("Ic_EtiquetaRFID_E") IsNot DBNull.Value Then
                    Me.IcEtiquetaRFIDE = reader("Ic_EtiquetaRFID_E")
                Else
                    Me.IcEtiquetaRFIDE = String.Empty
                End If

                'Ic_PontosFidelidade_I
                If reader("Ic_PontosFidelidade_I") IsNot DBNull.Value Then
                    Me.IcPontosFidelidadeI = reader("Ic_PontosFidelidade_I")
                Else
                    Me.IcPontosFidelidadeI = String.Empty
                End If

                'Ic_PontosFidelidade_A
                If reader("Ic_PontosFidelidade_A") IsNot DBNull.Value Then
                    Me.IcPontosFidelidadeA = reader("Ic_PontosFidelidade_A")
                Else
                    Me.IcPontosFidelidadeA = String.Empty
                End If

                'Ic_PontosFidelidade_C
                If reader("Ic_PontosFidelidade_C") IsNot DBNull.Value Then
                    Me.IcPontosFidelidadeC = reader("Ic_PontosFidelidade_C")
                Else
                    Me.IcPontosFidelidadeC = String.Empty
                End If

                'Ic_PontosFidelidade_E
                If reader("Ic_PontosFidelidade_E") IsNot DBNull.Value Then
                    Me.IcPontosFidelidadeE = reader("Ic_PontosFidelidade_E")
                Else
                    Me.IcPontosFidelidadeE = String.Empty
                End If

                'Ic_ResgateFidelidade_I
                If reader("Ic_ResgateFidelidade_I") IsNot DBNull.Value Then
                    Me.IcResgateFidelidadeI = reader("Ic_ResgateFidelidade_I")
                Else
                    Me.IcResgateFidelidadeI = String.Empty
                End If

                'Ic_ResgateFidelidade_A
                If reader("Ic_ResgateFidelidade_A") IsNot DBNull.Value Then
                    Me.IcResgateFidelidadeA = reader("Ic_ResgateFidelidade_A")
                Else
                    Me.IcResgateFidelidadeA = String.Empty
                End If

                'Ic_ResgateFidelidade_C
                If reader("Ic_ResgateFidelidade_C") IsNot DBNull.Value Then
                    Me.IcResgateFidelidadeC = reader("Ic_ResgateFidelidade_C")
                Else
                    Me.IcResgateFidelidadeC = String.Empty
                End If

                'Ic_ResgateFidelidade_E
                If reader("Ic_ResgateFidelidade_E") IsNot DBNull.Value Then
                    Me.IcResgateFidelidadeE = reader("Ic_ResgateFidelidade_E")
                Else
                    Me.IcResgateFidelidadeE = String.Empty
                End If

                'Ic_Brinde_I
                If reader("Ic_Brinde_I") IsNot DBNull.Value Then
                    Me.IcBrindeI = reader("Ic_Brinde_I")
                Else
                    Me.IcBrindeI = String.Empty
                End If

                'Ic_Brinde_A
                If reader("Ic_Brinde_A") IsNot DBNull.Value Then
                    Me.IcBrindeA = reader("Ic_Brinde_A")
                Else
                    Me.IcBrindeA = String.Empty
                End If

                'Ic_Brinde_C
                If reader("Ic_Brinde_C") IsNot DBNull.Value Then
                    Me.IcBrindeC = reader("Ic_Brinde_C")
                Else
                    Me.IcBrindeC = String.Empty
                End If

                'Ic_Brinde_E
                If reader("Ic_Brinde_E") IsNot DBNull.Value Then
                    Me.IcBrindeE = reader("Ic_Brinde_E")
                Else
                    Me.IcBrindeE = String.Empty
                End If

                'Ds_VariavelDeAmbiente
                If reader("Ds_VariavelDeAmbiente") IsNot DBNull.Value Then
                    ' A NULL here becomes an empty string like the flags, although this is a text
                    ' column and not a flag.
                    Me.DsVariavelDeAmbiente = reader("Ds_VariavelDeAmbiente")
                Else
                    ' The text is stored as read, with no parsing or trimming, and nothing else in
                    ' this method uses it.
                    Me.DsVariavelDeAmbiente = String.Empty
                End If

                'Ic_Abastecimento_C
                If reader("Ic_Abastecimento_C") IsNot DBNull.Value Then
                    ' Ic_Abastecimento has only a _C block. Ic_Estoque, Ic_Haver,
                    ' Ic_Inadimplencia, Ic_MovimentoCombustivel, Ic_Pagamento, Ic_Preco,
                    ' Ic_Recebimento and Ic_Resultado below likewise load just their _C column.
                    Me.IcAbastecimentoC = reader("Ic_Abastecimento_C")
                Else
                    Me.IcAbastecimentoC = String.Empty
                End If

                'Ic_Adquirente_A
                If reader("Ic_Adquirente_A") IsNot DBNull.Value Then
                    Me.IcAdquirenteA = reader("Ic_Adquirente_A")
                Else
                    Me.IcAdquirenteA = String.Empty
                End If

                'Ic_Adquirente_C
                If reader("Ic_Adquirente_C") IsNot DBNull.Value Then
                    Me.IcAdquirenteC = reader("Ic_Adquirente_C")
                Else
                    Me.IcAdquirenteC = String.Empty
                End If

                'Ic_Adquirente_E
                If reader("Ic_Adquirente_E") IsNot DBNull.Value Then
                    Me.IcAdquirenteE = reader("Ic_Adquirente_E")
                Else
                    Me.IcAdquirenteE = String.Empty
                End If

                'Ic_Adquirente_I
                If reader("Ic_Adquirente_I") IsNot DBNull.Value Then
                    Me.IcAdquirenteI = reader("Ic_Adquirente_I")
                Else
                    Me.IcAdquirenteI = String.Empty
                End If

                'Ic_ChequeTroco_A
                If reader("Ic_ChequeTroco_A") IsNot DBNull.Value Then
                    Me.IcChequeTrocoA = reader("Ic_ChequeTroco_A")
                Else
                    Me.IcChequeTrocoA = String.Empty
                End If

                'Ic_ChequeTroco_C
                If reader("Ic_ChequeTroco_C") IsNot DBNull.Value Then
                    Me.IcChequeTrocoC = reader("Ic_ChequeTroco_C")
                Else
                    Me.IcChequeTrocoC = String.Empty
                End If

                'Ic_ChequeTroco_E
                If reader("Ic_ChequeTroco_E") IsNot DBNull.Value Then
                    Me.IcChequeTrocoE = reader("Ic_ChequeTroco_E")
                Else
                    Me.IcChequeTrocoE = String.Empty
                End If

                'Ic_ChequeTroco_I
                If reader("Ic_ChequeTroco_I") IsNot DBNull.Value Then
                    Me.IcChequeTrocoI = reader("Ic_ChequeTroco_I")
                Else
                    Me.IcChequeTrocoI = String.Empty
                End If

                'Ic_ConciliacaoCartao_A
                If reader("Ic_ConciliacaoCartao_A") IsNot DBNull.Value Then
                    Me.IcConciliacaoCartaoA = reader("Ic_ConciliacaoCartao_A")
                Else
                    Me.IcConciliacaoCartaoA = String.Empty
                End If

                'Ic_ConciliacaoCartao_C
                If reader("Ic_ConciliacaoCartao_C") IsNot DBNull.Value Then
                    Me.IcConciliacaoCartaoC = reader("Ic_ConciliacaoCartao_C")
                Else
                    Me.IcConciliacaoCartaoC = String.Empty
                End If

                'Ic_Ctrc_A
                If reader("Ic_Ctrc_A") IsNot DBNull.Value Then
                    Me.IcCtrcA = reader("Ic_Ctrc_A")
                Else
                    Me.IcCtrcA = String.Empty
                End If

                'Ic_Ctrc_C
                If reader("Ic_Ctrc_C") IsNot DBNull.Value Then
                    Me.IcCtrcC = reader("Ic_Ctrc_C")
                Else
                    Me.IcCtrcC = String.Empty
                End If

                'Ic_Ctrc_E
                If reader("Ic_Ctrc_E") IsNot DBNull.Value Then
                    Me.IcCtrcE = reader("Ic_Ctrc_E")
                Else
                    Me.IcCtrcE = String.Empty
                End If

                'Ic_Ctrc_I
                If reader("Ic_Ctrc_I") IsNot DBNull.Value Then
                    Me.IcCtrcI = reader("Ic_Ctrc_I")
                Else
                    Me.IcCtrcI = String.Empty
                End If

                'Ic_Deposito_A
                If reader("Ic_Deposito_A") IsNot DBNull.Value Then
                    Me.IcDepositoA = reader("Ic_Deposito_A")
                Else
                    Me.IcDepositoA = String.Empty
                End If

                'Ic_Deposito_C
                If reader("Ic_Deposito_C") IsNot DBNull.Value Then
                    Me.IcDepositoC = reader("Ic_Deposito_C")
                Else
                    Me.IcDepositoC = String.Empty
                End If

                'Ic_Deposito_E
                If reader("Ic_Deposito_E") IsNot DBNull.Value Then
                    Me.IcDepositoE = reader("Ic_Deposito_E")
                Else
                    Me.IcDepositoE = String.Empty
                End If

                'Ic_Deposito_I
                If reader("Ic_Deposito_I") IsNot DBNull.Value Then
                    Me.IcDepositoI = reader("Ic_Deposito_I")
                Else
                    Me.IcDepositoI = String.Empty
                End If

                'Ic_Estoque_C
                If reader("Ic_Estoque_C") IsNot DBNull.Value Then
                    Me.IcEstoqueC = reader("Ic_Estoque_C")
                Else
                    Me.IcEstoqueC = String.Empty
                End If

                'Ic_EventoFolhaPagamento_A
                If reader("Ic_EventoFolhaPagamento_A") IsNot DBNull.Value Then
                    ' Ic_EventoFolhaPagamento and Ic_FolhaPagamento are separate four-column sets.
                    ' Looking up the shorter name never finds the longer column, so each set keeps
                    ' its own blocks.
                    Me.IcEventoFolhaPagamentoA = reader("Ic_EventoFolhaPagamento_A")
                Else
                    Me.IcEventoFolhaPagamentoA = String.Empty
                End If

                'Ic_EventoFolhaPagamento_C
                If reader("Ic_EventoFolhaPagamento_C") IsNot DBNull.Value Then
                    Me.IcEventoFolhaPagamentoC = reader("Ic_EventoFolhaPagamento_C")
                Else
                    Me.IcEventoFolhaPagamentoC = String.Empty
                End If

                'Ic_EventoFolhaPagamento_E
                If reader("Ic_EventoFolhaPagamento_E") IsNot DBNull.Value Then
                    Me.IcEventoFolhaPagamentoE = reader("Ic_EventoFolhaPagamento_E")
                Else
                    Me.IcEventoFolhaPagamentoE = String.Empty
                End If

                'Ic_EventoFolhaPagamento_I
                If reader("Ic_EventoFolhaPagamento_I") IsNot DBNull.Value Then
                    Me.IcEventoFolhaPagamentoI = reader("Ic_EventoFolhaPagamento_I")
                Else
                    Me.IcEventoFolhaPagamentoI = String.Empty
                End If

                'Ic_ExportacaoArquivoFiscal
                If reader("Ic_ExportacaoArquivoFiscal") IsNot DBNull.Value Then
                    ' Ic_ExportacaoArquivoFiscal and Ic_InformacoesGerenciaisEResultado carry no
                    ' suffix, unlike the suffixed Ic_ sets around them.
                    Me.IcExportacaoArquivoFiscal = reader("Ic_ExportacaoArquivoFiscal")
                Else
                    Me.IcExportacaoArquivoFiscal = String.Empty
                End If

                'Ic_FolhaPagamento_A
                If reader("Ic_FolhaPagamento_A") IsNot DBNull.Value Then
                    Me.IcFolhaPagamentoA = reader("Ic_FolhaPagamento_A")
                Else
                    Me.IcFolhaPagamentoA = String.Empty
                End If

                'Ic_FolhaPagamento_C
                If reader("Ic_FolhaPagamento_C") IsNot DBNull.Value Then
                    Me.IcFolhaPagamentoC = reader("Ic_FolhaPagamento_C")
                Else
                    Me.IcFolhaPagamentoC = String.Empty
                End If

                'Ic_FolhaPagamento_E
                If reader("Ic_FolhaPagamento_E") IsNot DBNull.Value Then
                    Me.IcFolhaPagamentoE = reader("Ic_FolhaPagamento_E")
                Else
                    Me.IcFolhaPagamentoE = String.Empty
                End If

                'Ic_FolhaPagamento_I
                If reader("Ic_FolhaPagamento_I") IsNot DBNull.Value Then
                    Me.IcFolhaPagamentoI = reader("Ic_FolhaPagamento_I")
                Else
                    Me.IcFolhaPagamentoI = String.Empty
                End If

                'Ic_GradeComissao_A
                If reader("Ic_GradeComissao_A") IsNot DBNull.Value Then
                    Me.IcGradeComissaoA = reader("Ic_GradeComissao_A")
                Else
                    Me.IcGradeComissaoA = String.Empty
                End If

                'Ic_GradeComissao_C
                If reader("Ic_GradeComissao_C") IsNot DBNull.Value Then
                    Me.IcGradeComissaoC = reader("Ic_GradeComissao_C")
                Else
                    Me.IcGradeComissaoC = String.Empty
                End If

                'Ic_Haver_C
                If reader("Ic_Haver_C") IsNot DBNull.Value Then
                    Me.IcHaverC = reader("Ic_Haver_C")
                Else
                    Me.IcHaverC = String.Empty
                End If

                'Ic_Inadimplencia_C
                If reader("Ic_Inadimplencia_C") IsNot DBNull.Value Then
                    Me.IcInadimplenciaC = reader("Ic_Inadimplencia_C")
                Else
                    Me.IcInadimplenciaC = String.Empty
                End If

                'Ic_InformacoesGerenciaisEResultado
                If reader("Ic_InformacoesGerenciaisEResultado") IsNot DBNull.Value Then
                    Me.IcInformacoesGerenciaisEResultado = reader("Ic_InformacoesGerenciaisEResultado")
                Else
                    Me.IcInformacoesGerenciaisEResultado = String.Empty
                End If

                'Ic_LancamentoPontoProgramaFidelidade_A
                If reader("Ic_LancamentoPontoProgramaFidelidade_A") IsNot DBNull.Value Then
                    Me.IcLancamentoPontoProgramaFidelidadeA = reader("Ic_LancamentoPontoProgramaFidelidade_A")
                Else
                    Me.IcLancamentoPontoProgramaFidelidadeA = String.Empty
                End If

                'Ic_LancamentoPontoProgramaFidelidade_C
                If reader("Ic_LancamentoPontoProgramaFidelidade_C") IsNot DBNull.Value Then
                    Me.IcLancamentoPontoProgramaFidelidadeC = reader("Ic_LancamentoPontoProgramaFidelidade_C")
                Else
                    Me.IcLancamentoPontoProgramaFidelidadeC = String.Empty
                End If

                'Ic_LancamentoPontoProgramaFidelidade_E
                If reader("Ic_LancamentoPontoProgramaFidelidade_E") IsNot DBNull.Value Then
                    Me.IcLancamentoPontoProgramaFidelidadeE = reader("Ic_LancamentoPontoProgramaFidelidade_E")
                Else
                    Me.IcLancamentoPontoProgramaFidelidadeE = String.Empty
                End If

                'Ic_LancamentoPontoProgramaFidelidade_I
                If reader("Ic_LancamentoPontoProgramaFidelidade_I") IsNot DBNull.Value Then
                    Me.IcLancamentoPontoProgramaFidelidadeI = reader("Ic_LancamentoPontoProgramaFidelidade_I")
                Else
                    Me.IcLancamentoPontoProgramaFidelidadeI = String.Empty
                End If

                'Ic_MovimentoCombustivel_C
                If reader("Ic_MovimentoCombustivel_C") IsNot DBNull.Value Then
                    Me.IcMovimentoCombustivelC = reader("Ic_MovimentoCombustivel_C")
                Else
                    Me.IcMovimentoCombustivelC = String.Empty
                End If

                'Ic_NegociacaoPreco_A
                If reader("Ic_NegociacaoPreco_A") IsNot DBNull.Value Then
                    Me.IcNegociacaoPrecoA = reader("Ic_NegociacaoPreco_A")
                Else
                    Me.IcNegociacaoPrecoA = String.Empty
                End If

                'Ic_NegociacaoPreco_C
                If reader("Ic_NegociacaoPreco_C") IsNot DBNull.Value Then
                    Me.IcNegociacaoPrecoC = reader("Ic_NegociacaoPreco_C")
                Else
                    Me.IcNegociacaoPrecoC = String.Empty
                End If

                'Ic_NegociacaoPreco_E
                If reader("Ic_NegociacaoPreco_E") IsNot DBNull.Value Then
                    Me.IcNegociacaoPrecoE = reader("Ic_NegociacaoPreco_E")
                Else
                    Me.IcNegociacaoPrecoE = String.Empty
                End If

                'Ic_NegociacaoPreco_I
                If reader("Ic_NegociacaoPreco_I") IsNot DBNull.Value Then
                    Me.IcNegociacaoPrecoI = reader("Ic_NegociacaoPreco_I")
                Else
                    Me.IcNegociacaoPrecoI = String.Empty
                End If

                'Ic_Pagamento_C
                If reader("Ic_Pagamento_C") IsNot DBNull.Value Then
                    Me.IcPagamentoC = reader("Ic_Pagamento_C")
                Else
                    Me.IcPagamentoC = String.Empty
                End If

                'Ic_Preco_C
                If reader("Ic_Preco_C") IsNot DBNull.Value Then
                    Me.IcPrecoC = reader("Ic_Preco_C")
                Else
                    Me.IcPrecoC = String.Empty
                End If

                'Ic_Recebimento_C
                If reader("Ic_Recebimento_C") IsNot DBNull.Value Then
                    Me.IcRecebimentoC = reader("Ic_Recebimento_C")
                Else
                    Me.IcRecebimentoC = String.Empty
                End If

                'Ic_Receita_A
                If reader("Ic_Receita_A") IsNot DBNull.Value Then
                    Me.IcReceitaA = reader("Ic_Receita_A")
                Else
                    Me.IcReceitaA = String.Empty
                End If

                'Ic_Receita_C
                If reader("Ic_Receita_C") IsNot DBNull.Value Then
                    Me.IcReceitaC = reader("Ic_Receita_C")
                Else
                    Me.IcReceitaC = String.Empty
                End If

                'Ic_Receita_E
                If reader("Ic_Receita_E") IsNot DBNull.Value Then
                    Me.IcReceitaE = reader("Ic_Receita_E")
                Else
                    Me.IcReceitaE = String.Empty
                End If

                'Ic_Receita_I
                If reader("Ic_Receita_I") IsNot DBNull.Value Then
                    Me.IcReceitaI = reader("Ic_Receita_I")
                Else
                    Me.IcReceitaI = String.Empty
                End If

                'Ic_ResgateCheque_A
                If reader("Ic_ResgateCheque_A") IsNot DBNull.Value Then
                    Me.IcResgateChequeA = reader("Ic_ResgateCheque_A")
                Else
                    Me.IcResgateChequeA = String.Empty
                End If

                'Ic_ResgateCheque_C
                If reader("Ic_ResgateCheque_C") IsNot DBNull.Value Then
                    Me.IcResgateChequeC = reader("Ic_ResgateCheque_C")
                Else
                    Me.IcResgateChequeC = String.Empty
                End If

                'Ic_ResgateCheque_E
                If reader("Ic_ResgateCheque_E") IsNot DBNull.Value Then
                    Me.IcResgateChequeE = reader("Ic_ResgateCheque_E")
                Else
                    Me.IcResgateChequeE = String.Empty
                End If

                'Ic_ResgateCheque_I
                If reader("Ic_ResgateCheque_I") IsNot DBNull.Value Then
                    Me.IcResgateChequeI = reader("Ic_ResgateCheque_I")
                Else
                    Me.IcResgateChequeI = String.Empty
                End If

                'Ic_Resultado_C
                If reader("Ic_Resultado_C") IsNot DBNull.Value Then
                    Me.IcResultadoC = reader("Ic_Resultado_C")
                Else
                    Me.IcResultadoC = String.Empty
                End If

                'Ic_Saque_A
                If reader("Ic_Saque_A") IsNot DBNull.Value Then
                    Me.IcSaqueA = reader("Ic_Saque_A")
                Else
                    Me.IcSaqueA = String.Empty
                End If

                'Ic_Saque_C
                If reader("Ic_Saque_C") IsNot DBNull.Value Then
                    Me.IcSaqueC = reader("Ic_Saque_C")
                Else
                    Me.IcSaqueC = String.Empty
                End If

                'Ic_Saque_E
                If reader("Ic_Saque_E") IsNot DBNull.Value Then
                    Me.IcSaqueE = reader("Ic_Saque_E")
                Else
                    Me.IcSaqueE = String.Empty
                End If

                'Ic_Saque_I
                If reader("Ic_Saque_I") IsNot DBNull.Value Then
                    Me.IcSaqueI = reader("Ic_Saque_I")
                Else
                    Me.IcSaqueI = String.Empty
                End If

                'Qt_MaximoDiasPermitidoGerarNfeDeNfce
                If reader("Qt_MaximoDiasPermitidoGerarNfeDeNfce") IsNot DBNull.Value Then
                    ' A stored count of 30 is copied as 30. There is no clamp, so a negative
                    ' stored count reaches the property unchanged.
                    Me.QtMaximoDiasPermitidoGerarNfeDeNfce = reader("Qt_MaximoDiasPermitidoGerarNfeDeNfce")
                Else
                    ' A NULL day count becomes 0, indistinguishable from a stored 0.
                    Me.QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                End If

                'Ic_IncluirFechamentoCartao
                If reader("Ic_IncluirFechamentoCartao") IsNot DBNull.Value Then
                    ' The FechamentoCartao columns come in the order Incluir, Alterar, Consultar,
                    ' Excluir, each loaded independently into its own property.
                    Me.IcIncluirFechamentoCartao = reader("Ic_IncluirFechamentoCartao")
                Else
                    Me.IcIncluirFechamentoCartao = String.Empty
                End If

                'Ic_AlterarFechamentoCartao
                If reader("Ic_AlterarFechamentoCartao") IsNot DBNull.Value Then
                    Me.IcAlterarFechamentoCartao = reader("Ic_AlterarFechamentoCartao")
                Else
                    Me.IcAlterarFechamentoCartao = String.Empty
                End If

                'Ic_ConsultarFechamentoCartao
                If reader("Ic_ConsultarFechamentoCartao") IsNot DBNull.Value Then
                    Me.IcConsultarFechamentoCartao = reader("Ic_ConsultarFechamentoCartao")
                Else
                    Me.IcConsultarFechamentoCartao = String.Empty
                End If

                'Ic_ExcluirFechamentoCartao
                If reader("Ic_ExcluirFechamentoCartao") IsNot DBNull.Value Then
                    Me.IcExcluirFechamentoCartao = reader("Ic_ExcluirFechamentoCartao")
                Else
                    Me.IcExcluirFechamentoCartao = String.Empty
                End If

                'Ic_ExcluirItemDeNfce
                If reader("Ic_ExcluirItemDeNfce") IsNot DBNull.Value Then
                    ' Ic_ExcluirItemDeNfce, Ic_CancelarNfce and Ic_InutilizarNfce are loaded
                    ' independently of Qt_MaximoDiasPermitidoGerarNfeDeNfce above. This method
                    ' keeps no rule tying the day count to them.
                    Me.IcExcluirItemDeNfce = reader("Ic_ExcluirItemDeNfce")
                Else
                    Me.IcExcluirItemDeNfce = String.Empty
                End If

                'Ic_CancelarNfce
                If reader("Ic_CancelarNfce") IsNot DBNull.Value Then
                    Me.IcCancelarNfce = reader("Ic_CancelarNfce")
                Else
                    Me.IcCancelarNfce = String.Empty
                End If

                'Ic_InutilizarNfce
                If reader("Ic_InutilizarNfce") IsNot DBNull.Value Then
                    Me.IcInutilizarNfce = reader("Ic_InutilizarNfce")
                Else
                    Me.IcInutilizarNfce = String.Empty
                End If

                'Ic_PermitidoInformarDataAberturaCaixaNoGerencial
                If reader("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") IsNot DBNull.Value Then
                    Me.IcPermitidoInformarDataAberturaCaixaNoGerencial = reader("Ic_PermitidoInformarDataAberturaCaixaNoGerencial")
                Else
                    Me.IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
                End If

                'No_CheckSum
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    ' The checksum is loaded like any other column. This method neither recomputes
                    ' it nor compares it against the other values just loaded.
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    ' A NULL checksum becomes 0, the same as a stored 0.
                    Me.NoCheckSum = 0
                End If

            End If

            ' This flag is cleared whether or not a row was found. When the lookup returns no row,
            ' every property keeps the value it had before the call, yet the object is still
            ' marked as not updated. A caller therefore cannot use this flag alone to tell a
            ' missing user from a loaded one.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            ' Any failure during the copy, including a missing column or a failed conversion,
            ' reaches the caller only after the Finally block has closed the reader.
            ' _icFoiAtualizado keeps its earlier value in that case.
            Throw ex

        Finally

            ' Only a reader that was actually returned is closed. If the DAL call threw, reader is
            ' still Nothing from its declaration and Close is skipped.
            If Not reader Is Nothing Then
                ' Close runs on both the normal and the exception path, so the reader does not
                ' stay open after this method returns.
                reader.Close()
            End If

        End Try

    End Sub

End Class
