' Loads user records and turns each result row into a UsuarioBO with all of its flag and setting
' columns filled in. The single method, _consultar, first asks _acessoPermitido whether the
' Consultar operation is allowed. It then gets a data-access object from FabricaDeDados, requests
' a reader filtered by the optional person, user, name and employee arguments, and walks that
' reader row by row. Each column is copied into the matching UsuarioBO property, and a NULL is
' replaced by a fixed default for that column. The Finally block closes the reader whether the
' loop finishes or fails, and the BDados of this instance is passed both to the DAL call and to
' every UsuarioBO created.
Imports System.ServiceModel.Configuration
Imports System.Windows

Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.OFX
Imports FirebirdSql.Data.FirebirdClient
Imports MDFe.Classes.Retorno
Imports Newtonsoft.Json

Partial Public Class UsuarioBP

    ''' <summary>
    ''' Returns one UsuarioBO per row that the DAL yields for the given filters, in the order the
    ''' reader delivers them. Every filter is optional and is forwarded unchanged, so a call with no
    ''' arguments sends 0, 0, an empty string and 0; what those values select is decided inside the
    ''' DAL. The result is a new list and is never Nothing: zero rows give an empty list, while a
    ''' refused consult or a data error raises an exception instead of returning.
    ''' </summary>
    Friend Function _consultar(
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdUsuario As Integer = 0,
                              Optional ByVal NmUsuario As String = "",
                              Optional ByVal CdFuncionario As Integer = 0) As List(Of UsuarioBO)

        ' A new data-access object is requested from the factory on every call, so nothing held by
        ' a DAL instance carries over between consults. Only the IUsuarioDAL contract is used
        ' here; the concrete class is whatever the factory builds.
        Dim dao As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        ' Starts as Nothing on purpose. The Finally block uses that value to tell whether the
        ' query ever returned a reader, and it skips Close when the permission check or the DAL
        ' call failed before dr was assigned.
        Dim dr As System.Data.Common.DbDataReader = Nothing
        ' Created before the Try so that the Return at the end always has a list to hand back.
        ' When the reader yields no rows, the list is returned empty and not as Nothing.
        Dim lstUsuarioBO As New List(Of UsuarioBO)

        ' The permission check is inside this Try, so its exception also passes through the Catch
        ' and the Finally below. Because dr is still Nothing at that point, nothing gets closed.
        Try

            ' This gate must run before the DAL call. Reversing the order would query the database
            ' and open a reader for a user who is then refused. The operation is named by the
            ' literal string Consultar, which has to match the name _acessoPermitido checks
            ' against.
            If Not Me._acessoPermitido("Consultar") Then

                ' An exception is raised here instead of returning an empty list, so a caller can
                ' tell a refused consult apart from a consult that matched no user. No query has
                ' run at this point.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' The four filters go to the DAL in the same order as this method's parameters,
            ' together with this instance's BDados. CdPessoaUsuaria, CdUsuario and CdFuncionario
            ' are all Integer, so swapping two of them at this call would still compile and would
            ' silently filter on the wrong column.
            dr = dao._consultar(Me.BDados, CdPessoaUsuaria, CdUsuario, NmUsuario,
                                CdFuncionario)

            ' Read moves to the next row and returns False once the rows run out. An empty result
            ' therefore never enters the loop and leaves the list empty, and each pass builds
            ' exactly one UsuarioBO.
            Do While dr.Read

                ' A new object is created for every row, so rows never share a UsuarioBO. Each one
                ' is constructed with the same BDados that served the query in this method.
                Dim o As New UsuarioBO(Me.BDados)

                ' Every block below reads its column by name and tests it against DBNull.Value
                ' first. A NULL column comes back as DBNull.Value, not Nothing, so an Is Nothing
                ' test would not catch it. The Else branch then supplies a fixed default for that
                ' property.
                With o

                    ' This holds for every lookup in the With block: dr(name) throws
                    ' IndexOutOfRangeException when the result set has no column of that name.
                    ' Each name read here must therefore be returned by the DAL's query, and
                    ' removing one column there makes this method fail on the first row.
                    If Not dr("Cd_Funcionario") Is DBNull.Value Then
                        ' The Object returned by the reader is converted implicitly to the
                        ' property's declared type when it is assigned. For example, a stored 42
                        ' becomes CdFuncionario 42.
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        ' After this point a NULL Cd_Funcionario and a stored 0 both end as 0, and
                        ' the returned object keeps no trace of which case it was.
                        .CdFuncionario = 0
                    End If

                    ' Same NULL-to-0 rule for Cd_PessoaUsuaria. The value 0 is also the default of
                    ' the CdPessoaUsuaria filter parameter, so the value read back for a NULL
                    ' column equals the value sent when no filter was given.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    ' Cd_Usuario follows the same rule, so every row with a NULL code comes back
                    ' as CdUsuario 0. Several such rows would all share that one value in the
                    ' returned list.
                    If Not dr("Cd_Usuario") Is DBNull.Value Then
                        .CdUsuario = dr("Cd_Usuario")
                    Else
                        .CdUsuario = 0
                    End If

                    ' Ds_CriptoSenha is copied exactly as stored, with no decoding or
                    ' transformation in this method. A NULL becomes String.Empty, so DsCriptoSenha
                    ' is empty both when the column is NULL and when it holds an empty string.
                    If Not dr("Ds_CriptoSenha") Is DBNull.Value Then
                        .DsCriptoSenha = dr("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If

                    ' From here most flag columns default to String.Empty rather than to any
                    ' particular value. Once loaded, an empty flag means either NULL in the
                    ' database or a stored empty string, and the two cases can no longer be told
                    ' apart.
                    If Not dr("Fl_DescontoAbastecimento") Is DBNull.Value Then
                        .FlDescontoAbastecimento = dr("Fl_DescontoAbastecimento")
                    Else
                        ' Any equality test against a nonempty flag value is False for a NULL
                        ' column after this default, so NULL flags read as unset.
                        .FlDescontoAbastecimento = String.Empty
                    End If

                    ' The Bancos columns form the first group of four columns that share a stem
                    ' and end in _A, _C, _E and _I. Each member is read and defaulted on its own,
                    ' so a NULL in one member does not affect the other three.
                    If Not dr("FlCBancos_A") Is DBNull.Value Then
                        .FlCBancosA = dr("FlCBancos_A")
                    Else
                        .FlCBancosA = String.Empty
                    End If

                    ' The column string FlcBancos_C and its property FlcBancosC are capitalized
                    ' differently from their FlCBancos_A neighbours. Each string is used exactly
                    ' as written, and when renaming, the column string must follow the query while
                    ' the property must follow UsuarioBO.
                    If Not dr("FlcBancos_C") Is DBNull.Value Then
                        .FlcBancosC = dr("FlcBancos_C")
                    Else
                        .FlcBancosC = String.Empty
                    End If

                    ' For example, a row with a stored value in FlcBancos_E and NULL in
                    ' FlCBancos_I gives FlcBancosE that value and FlCBancosI an empty string. No
                    ' check ties the members of a group together.
                    If Not dr("FlcBancos_E") Is DBNull.Value Then
                        .FlcBancosE = dr("FlcBancos_E")
                    Else
                        .FlcBancosE = String.Empty
                    End If

                    If Not dr("FlCBancos_I") Is DBNull.Value Then
                        .FlCBancosI = dr("FlCBancos_I")
                    Else
                        .FlCBancosI = String.Empty
                    End If

                    ' The Bicos group repeats the same four-suffix pattern. Nothing in this method
                    ' enumerates columns automatically, so a fifth column added to the table needs
                    ' its own If block here to be loaded.
                    If Not dr("FlCBicos_A") Is DBNull.Value Then
                        .FlCBicosA = dr("FlCBicos_A")
                    Else
                        .FlCBicosA = String.Empty
                    End If

                    If Not dr("FlCBicos_C") Is DBNull.Value Then
                        .FlCBicosC = dr("FlCBicos_C")
                    Else
                        .FlCBicosC = String.Empty
                    End If

                    ' Like every block here, this one assigns only its own property. A misspelled
                    ' column string is not caught at compile time and only shows up as an
                    ' exception when the first row is read.
                    If Not dr("FlCBicos_E") Is DBNull.Value Then
                        .FlCBicosE = dr("FlCBicos_E")
                    Else
                        .FlCBicosE = String.Empty
                    End If

                    If Not dr("FlCBicos_I") Is DBNull.Value Then
                        .FlCBicosI = dr("FlCBicos_I")
                    Else
                        .FlCBicosI = String.Empty
                    End If

                    ' In the CarCob group, both the column strings and the property names use a
                    ' lowercase c after Fl. The two spellings are independent, so renaming the
                    ' property does not rename the column, and the reverse is also true.
                    If Not dr("FlcCarCob_A") Is DBNull.Value Then
                        .FlcCarCobA = dr("FlcCarCob_A")
                    Else
                        .FlcCarCobA = String.Empty
                    End If

                    If Not dr("FlcCarCob_C") Is DBNull.Value Then
                        .FlcCarCobC = dr("FlcCarCob_C")
                    Else
                        .FlcCarCobC = String.Empty
                    End If

                    ' If FlcCarCob_E is NULL for a row, FlcCarCobE is String.Empty, whatever the
                    ' other three CarCob columns hold.
                    If Not dr("FlcCarCob_E") Is DBNull.Value Then
                        .FlcCarCobE = dr("FlcCarCob_E")
                    Else
                        .FlcCarCobE = String.Empty
                    End If

                    If Not dr("FlcCarCob_I") Is DBNull.Value Then
                        .FlcCarCobI = dr("FlcCarCob_I")
                    Else
                        .FlcCarCobI = String.Empty
                    End If

                    ' The Cartao group goes back to the FlC prefix. Its four columns follow the
                    ' same rule of copying the value when present and using String.Empty when
                    ' NULL.
                    If Not dr("FlCCartao_A") Is DBNull.Value Then
                        .FlCCartaoA = dr("FlCCartao_A")
                    Else
                        .FlCCartaoA = String.Empty
                    End If

                    If Not dr("FlCCartao_C") Is DBNull.Value Then
                        .FlCCartaoC = dr("FlCCartao_C")
                    Else
                        .FlCCartaoC = String.Empty
                    End If

                    If Not dr("FlCCartao_E") Is DBNull.Value Then
                        .FlCCartaoE = dr("FlCCartao_E")
                    Else
                        .FlCCartaoE = String.Empty
                    End If

                    ' The _I member is the last of the Cartao group. The next block starts the
                    ' Cliente group, which again has all four suffixes.
                    If Not dr("FlCCartao_I") Is DBNull.Value Then
                        .FlCCartaoI = dr("FlCCartao_I")
                    Else
                        .FlCCartaoI = String.Empty
                    End If

                    ' In the Cliente group, as in the others, the suffix on the column name
                    ' becomes the final letter of the property name with the underscore dropped:
                    ' FlCCliente_A maps to FlCClienteA.
                    If Not dr("FlCCliente_A") Is DBNull.Value Then
                        .FlCClienteA = dr("FlCCliente_A")
                    Else
                        .FlCClienteA = String.Empty
                    End If

                    If Not dr("FlCCliente_C") Is DBNull.Value Then
                        .FlCClienteC = dr("FlCCliente_C")
                    Else
                        .FlCClienteC = String.Empty
                    End If

                    If Not dr("FlCCliente_E") Is DBNull.Value Then
                        .FlCClienteE = dr("FlCCliente_E")
                    Else
                        .FlCClienteE = String.Empty
                    End If

                    ' After the four-suffix Cliente columns come several Cliente-related columns
                    ' that exist only with the _I suffix. Each of those has exactly one property.
                    If Not dr("FlCCliente_I") Is DBNull.Value Then
                        .FlCClienteI = dr("FlCCliente_I")
                    Else
                        .FlCClienteI = String.Empty
                    End If

                    ' FlcClienteCobBloq_I is read under that exact name with a lowercase c. Its
                    ' property FlcClienteCobBloqI keeps the same casing.
                    If Not dr("FlcClienteCobBloq_I") Is DBNull.Value Then
                        .FlcClienteCobBloqI = dr("FlcClienteCobBloq_I")
                    Else
                        .FlcClienteCobBloqI = String.Empty
                    End If

                    If Not dr("FlcClienteCom_I") Is DBNull.Value Then
                        .FlcClienteComI = dr("FlcClienteCom_I")
                    Else
                        .FlcClienteComI = String.Empty
                    End If

                    ' FlCClienteCred_I uses the uppercase C form again. Casing varies from column
                    ' to column in this method, so each name must be copied exactly when new
                    ' blocks are added.
                    If Not dr("FlCClienteCred_I") Is DBNull.Value Then
                        .FlCClienteCredI = dr("FlCClienteCred_I")
                    Else
                        .FlCClienteCredI = String.Empty
                    End If

                    ' When FlCClienteLibCredito_I is NULL, FlCClienteLibCreditoI is String.Empty
                    ' and not Nothing. Callers can therefore call string methods on it without a
                    ' Nothing check.
                    If Not dr("FlCClienteLibCredito_I") Is DBNull.Value Then
                        .FlCClienteLibCreditoI = dr("FlCClienteLibCredito_I")
                    Else
                        .FlCClienteLibCreditoI = String.Empty
                    End If

                    ' This is one of the longest column names in the method and is still just a
                    ' string literal. A typo in it would surface only at run time, as
                    ' IndexOutOfRangeException on the first row.
                    If Not dr("FlCClienteLibVendaCupomAssinado_I") Is DBNull.Value Then
                        .FlCClienteLibVendaCupomAssinadoI = dr("FlCClienteLibVendaCupomAssinado_I")
                    Else
                        .FlCClienteLibVendaCupomAssinadoI = String.Empty
                    End If

                    ' The ConBan group is again a full set of _A, _C, _E and _I columns, each read
                    ' independently.
                    If Not dr("FlCConBan_A") Is DBNull.Value Then
                        .FlCConBanA = dr("FlCConBan_A")
                    Else
                        .FlCConBanA = String.Empty
                    End If

                    If Not dr("FlCConBan_C") Is DBNull.Value Then
                        .FlCConBanC = dr("FlCConBan_C")
                    Else
                        .FlCConBanC = String.Empty
                    End If

                    If Not dr("FlCConBan_E") Is DBNull.Value Then
                        .FlCConBanE = dr("FlCConBan_E")
                    Else
                        .FlCConBanE = String.Empty
                    End If

                    ' FlCConBan_I closes the ConBan group. All four of its members share the
                    ' String.Empty default.
                    If Not dr("FlCConBan_I") Is DBNull.Value Then
                        .FlCConBanI = dr("FlCConBan_I")
                    Else
                        .FlCConBanI = String.Empty
                    End If

                    ' FlcCondEspecialPreco_U is the first column with a _U suffix. It maps to a
                    ' single property and defaults to String.Empty, like the four-suffix flags.
                    If Not dr("FlcCondEspecialPreco_U") Is DBNull.Value Then
                        .FlcCondEspecialPrecoU = dr("FlcCondEspecialPreco_U")
                    Else
                        .FlcCondEspecialPrecoU = String.Empty
                    End If

                    ' The Fornecedor group follows the four-suffix layout. For example, a row with
                    ' NULL in all four columns yields four empty strings, and no error is raised.
                    If Not dr("FlCFornecedor_A") Is DBNull.Value Then
                        .FlCFornecedorA = dr("FlCFornecedor_A")
                    Else
                        .FlCFornecedorA = String.Empty
                    End If

                    If Not dr("FlCFornecedor_C") Is DBNull.Value Then
                        .FlCFornecedorC = dr("FlCFornecedor_C")
                    Else
                        .FlCFornecedorC = String.Empty
                    End If

                    If Not dr("FlCFornecedor_E") Is DBNull.Value Then
                        .FlCFornecedorE = dr("FlCFornecedor_E")
                    Else
                        .FlCFornecedorE = String.Empty
                    End If

                    ' The _I member of the Fornecedor group goes through the same DBNull test as
                    ' every other flag column.
                    If Not dr("FlCFornecedor_I") Is DBNull.Value Then
                        .FlCFornecedorI = dr("FlCFornecedor_I")
                    Else
                        .FlCFornecedorI = String.Empty
                    End If

                    ' The Funcionario flag group is a separate set of columns from Cd_Funcionario
                    ' and Nm_Funcionario. Its four members are string flags that default to
                    ' String.Empty, not to 0.
                    If Not dr("FlCFuncionario_A") Is DBNull.Value Then
                        .FlCFuncionarioA = dr("FlCFuncionario_A")
                    Else
                        .FlCFuncionarioA = String.Empty
                    End If

                    If Not dr("FlCFuncionario_C") Is DBNull.Value Then
                        .FlCFuncionarioC = dr("FlCFuncionario_C")
                    Else
                        .FlCFuncionarioC = String.Empty
                    End If

                    If Not dr("FlCFuncionario_E") Is DBNull.Value Then
                        .FlCFuncionarioE = dr("FlCFuncionario_E")
                    Else
                        .FlCFuncionarioE = String.Empty
                    End If

                    If Not dr("FlCFuncionario_I") Is DBNull.Value Then
                        .FlCFuncionarioI = dr("FlCFuncionario_I")
                    Else
                        .FlCFuncionarioI = String.Empty
                    End If

                    ' This is a single _I column with no A, C or E siblings. Its value is copied
                    ' unchanged, or replaced by String.Empty when NULL.
                    If Not dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I") Is DBNull.Value Then
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I")
                    Else
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
                    End If

                    If Not dr("FlCPonVen_A") Is DBNull.Value Then
                        .FlCPonVenA = dr("FlCPonVen_A")
                    Else
                        .FlCPonVenA = String.Empty
                    End If

                    If Not dr("FlCPonVen_C") Is DBNull.Value Then
                        .FlCPonVenC = dr("FlCPonVen_C")
                    Else
                        .FlCPonVenC = String.Empty
                    End If

                    If Not dr("FlCPonVen_E") Is DBNull.Value Then
                        .FlCPonVenE = dr("FlCPonVen_E")
                    Else
                        .FlCPonVenE = String.Empty
                    End If

                    If Not dr("FlCPonVen_I") Is DBNull.Value Then
                        .FlCPonVenI = dr("FlCPonVen_I")
                    Else
                        .FlCPonVenI = String.Empty
                    End If

                    ' The Produtos group follows the same rule: a present value is copied as is,
                    ' and a NULL becomes String.Empty.
                    If Not dr("FlCProdutos_A") Is DBNull.Value Then
                        .FlCProdutosA = dr("FlCProdutos_A")
                    Else
                        .FlCProdutosA = String.Empty
                    End If

                    If Not dr("FlCProdutos_C") Is DBNull.Value Then
                        .FlCProdutosC = dr("FlCProdutos_C")
                    Else
                        .FlCProdutosC = String.Empty
                    End If

                    If Not dr("FlCProdutos_E") Is DBNull.Value Then
                        .FlCProdutosE = dr("FlCProdutos_E")
                    Else
                        .FlCProdutosE = String.Empty
                    End If

                    ' The last Produtos member is defaulted like the others, so a partially filled
                    ' Produtos group in the database stays partially filled in the object.
                    If Not dr("FlCProdutos_I") Is DBNull.Value Then
                        .FlCProdutosI = dr("FlCProdutos_I")
                    Else
                        .FlCProdutosI = String.Empty
                    End If

                    ' The Secoes group has four columns, each with its own property.
                    If Not dr("FlCSecoes_A") Is DBNull.Value Then
                        .FlCSecoesA = dr("FlCSecoes_A")
                    Else
                        .FlCSecoesA = String.Empty
                    End If

                    If Not dr("FlCSecoes_C") Is DBNull.Value Then
                        .FlCSecoesC = dr("FlCSecoes_C")
                    Else
                        .FlCSecoesC = String.Empty
                    End If

                    If Not dr("FlCSecoes_E") Is DBNull.Value Then
                        .FlCSecoesE = dr("FlCSecoes_E")
                    Else
                        .FlCSecoesE = String.Empty
                    End If

                    If Not dr("FlCSecoes_I") Is DBNull.Value Then
                        .FlCSecoesI = dr("FlCSecoes_I")
                    Else
                        .FlCSecoesI = String.Empty
                    End If

                    ' The Usuarios group uses the same four suffixes. These are flag columns on
                    ' the user row and are separate from the user identity columns read at the
                    ' top.
                    If Not dr("FlCUsuarios_A") Is DBNull.Value Then
                        .FlCUsuariosA = dr("FlCUsuarios_A")
                    Else
                        .FlCUsuariosA = String.Empty
                    End If

                    If Not dr("FlCUsuarios_C") Is DBNull.Value Then
                        .FlCUsuariosC = dr("FlCUsuarios_C")
                    Else
                        .FlCUsuariosC = String.Empty
                    End If

                    If Not dr("FlCUsuarios_E") Is DBNull.Value Then
                        .FlCUsuariosE = dr("FlCUsuarios_E")
                    Else
                        .FlCUsuariosE = String.Empty
                    End If

                    If Not dr("FlCUsuarios_I") Is DBNull.Value Then
                        .FlCUsuariosI = dr("FlCUsuarios_I")
                    Else
                        .FlCUsuariosI = String.Empty
                    End If

                    ' The Veiculos group is the last FlC-prefixed four-column group. After it, the
                    ' prefixes change to FlE, Flm and FlM.
                    If Not dr("FlCVeiculos_A") Is DBNull.Value Then
                        .FlCVeiculosA = dr("FlCVeiculos_A")
                    Else
                        .FlCVeiculosA = String.Empty
                    End If

                    If Not dr("FlCVeiculos_C") Is DBNull.Value Then
                        .FlCVeiculosC = dr("FlCVeiculos_C")
                    Else
                        .FlCVeiculosC = String.Empty
                    End If

                    If Not dr("FlCVeiculos_E") Is DBNull.Value Then
                        .FlCVeiculosE = dr("FlCVeiculos_E")
                    Else
                        .FlCVeiculosE = String.Empty
                    End If

                    ' If FlCVeiculos_I is NULL, FlCVeiculosI becomes String.Empty. This matches
                    ' the rest of its group.
                    If Not dr("FlCVeiculos_I") Is DBNull.Value Then
                        .FlCVeiculosI = dr("FlCVeiculos_I")
                    Else
                        .FlCVeiculosI = String.Empty
                    End If

                    ' FlEFaturamento_U is the second single _U column. It has one property and the
                    ' String.Empty default.
                    If Not dr("FlEFaturamento_U") Is DBNull.Value Then
                        .FlEFaturamentoU = dr("FlEFaturamento_U")
                    Else
                        .FlEFaturamentoU = String.Empty
                    End If

                    ' The FecDiario group uses the FlE prefix but the same four-suffix layout and
                    ' defaults as the FlC groups.
                    If Not dr("FlEFecDiario_A") Is DBNull.Value Then
                        .FlEFecDiarioA = dr("FlEFecDiario_A")
                    Else
                        .FlEFecDiarioA = String.Empty
                    End If

                    If Not dr("FlEFecDiario_C") Is DBNull.Value Then
                        .FlEFecDiarioC = dr("FlEFecDiario_C")
                    Else
                        .FlEFecDiarioC = String.Empty
                    End If

                    If Not dr("FlEFecDiario_E") Is DBNull.Value Then
                        .FlEFecDiarioE = dr("FlEFecDiario_E")
                    Else
                        .FlEFecDiarioE = String.Empty
                    End If

                    If Not dr("FlEFecDiario_I") Is DBNull.Value Then
                        .FlEFecDiarioI = dr("FlEFecDiario_I")
                    Else
                        .FlEFecDiarioI = String.Empty
                    End If

                    ' FlmCaixaConferencia_U has a lowercase m after Fl in both the column string
                    ' and the property. It is kept exactly as written.
                    If Not dr("FlmCaixaConferencia_U") Is DBNull.Value Then
                        .FlmCaixaConferenciaU = dr("FlmCaixaConferencia_U")
                    Else
                        .FlmCaixaConferenciaU = String.Empty
                    End If

                    ' The Cobrancas group is the first of the FlM-prefixed four-column groups.
                    If Not dr("FlMCobrancas_A") Is DBNull.Value Then
                        .FlMCobrancasA = dr("FlMCobrancas_A")
                    Else
                        .FlMCobrancasA = String.Empty
                    End If

                    If Not dr("FlMCobrancas_C") Is DBNull.Value Then
                        .FlMCobrancasC = dr("FlMCobrancas_C")
                    Else
                        .FlMCobrancasC = String.Empty
                    End If

                    If Not dr("FlMCobrancas_E") Is DBNull.Value Then
                        .FlMCobrancasE = dr("FlMCobrancas_E")
                    Else
                        .FlMCobrancasE = String.Empty
                    End If

                    If Not dr("FlMCobrancas_I") Is DBNull.Value Then
                        .FlMCobrancasI = dr("FlMCobrancas_I")
                    Else
                        .FlMCobrancasI = String.Empty
                    End If

                    ' The ColetaDeSangria group and the ConferenciaDeColetaDeSangria group further
                    ' down are separate columns with separate properties. A value in one never
                    ' fills the other.
                    If Not dr("FlMColetaDeSangria_A") Is DBNull.Value Then
                        .FlMColetaDeSangriaA = dr("FlMColetaDeSangria_A")
                    Else
                        .FlMColetaDeSangriaA = String.Empty
                    End If

                    If Not dr("FlMColetaDeSangria_C") Is DBNull.Value Then
                        .FlMColetaDeSangriaC = dr("FlMColetaDeSangria_C")
                    Else
                        .FlMColetaDeSangriaC = String.Empty
                    End If

                    If Not dr("FlMColetaDeSangria_E") Is DBNull.Value Then
                        .FlMColetaDeSangriaE = dr("FlMColetaDeSangria_E")
                    Else
                        .FlMColetaDeSangriaE = String.Empty
                    End If

                    ' The _I member of ColetaDeSangria is defaulted independently of its three
                    ' siblings.
                    If Not dr("FlMColetaDeSangria_I") Is DBNull.Value Then
                        .FlMColetaDeSangriaI = dr("FlMColetaDeSangria_I")
                    Else
                        .FlMColetaDeSangriaI = String.Empty
                    End If

                    ' The ConCor group follows the usual four-suffix pattern.
                    If Not dr("FlMConCor_A") Is DBNull.Value Then
                        .FlMConCorA = dr("FlMConCor_A")
                    Else
                        .FlMConCorA = String.Empty
                    End If

                    If Not dr("FlMConCor_C") Is DBNull.Value Then
                        .FlMConCorC = dr("FlMConCor_C")
                    Else
                        .FlMConCorC = String.Empty
                    End If

                    If Not dr("FlMConCor_E") Is DBNull.Value Then
                        .FlMConCorE = dr("FlMConCor_E")
                    Else
                        .FlMConCorE = String.Empty
                    End If

                    If Not dr("FlMConCor_I") Is DBNull.Value Then
                        .FlMConCorI = dr("FlMConCor_I")
                    Else
                        .FlMConCorI = String.Empty
                    End If

                    ' This stem is the longest in the method. Its four columns still follow the
                    ' plain suffix-to-property rule: _A becomes the trailing A of
                    ' FlMConferenciaDeColetaDeSangriaA.
                    If Not dr("FlMConferenciaDeColetaDeSangria_A") Is DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaA = dr("FlMConferenciaDeColetaDeSangria_A")
                    Else
                        .FlMConferenciaDeColetaDeSangriaA = String.Empty
                    End If

                    If Not dr("FlMConferenciaDeColetaDeSangria_C") Is DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaC = dr("FlMConferenciaDeColetaDeSangria_C")
                    Else
                        .FlMConferenciaDeColetaDeSangriaC = String.Empty
                    End If

                    If Not dr("FlMConferenciaDeColetaDeSangria_E") Is DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaE = dr("FlMConferenciaDeColetaDeSangria_E")
                    Else
                        .FlMConferenciaDeColetaDeSangriaE = String.Empty
                    End If

                    If Not dr("FlMConferenciaDeColetaDeSangria_I") Is DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaI = dr("FlMConferenciaDeColetaDeSangria_I")
                    Else
                        .FlMConferenciaDeColetaDeSangriaI = String.Empty
                    End If

                    ' The ConPag group is another FlM set of four, with String.Empty for each
                    ' NULL.
                    If Not dr("FlMConPag_A") Is DBNull.Value Then
                        .FlMConPagA = dr("FlMConPag_A")
                    Else
                        .FlMConPagA = String.Empty
                    End If

                    If Not dr("FlMConPag_C") Is DBNull.Value Then
                        .FlMConPagC = dr("FlMConPag_C")
                    Else
                        .FlMConPagC = String.Empty
                    End If

                    If Not dr("FlMConPag_E") Is DBNull.Value Then
                        .FlMConPagE = dr("FlMConPag_E")
                    Else
                        .FlMConPagE = String.Empty
                    End If

                    If Not dr("FlMConPag_I") Is DBNull.Value Then
                        .FlMConPagI = dr("FlMConPag_I")
                    Else
                        .FlMConPagI = String.Empty
                    End If

                    ' The ContasAPagar group is another set of four. Each column is tested for
                    ' DBNull before it is copied.
                    If Not dr("FlMContasAPagar_A") Is DBNull.Value Then
                        .FlMContasAPagarA = dr("FlMContasAPagar_A")
                    Else
                        .FlMContasAPagarA = String.Empty
                    End If

                    If Not dr("FlMContasAPagar_C") Is DBNull.Value Then
                        .FlMContasAPagarC = dr("FlMContasAPagar_C")
                    Else
                        .FlMContasAPagarC = String.Empty
                    End If

                    If Not dr("FlMContasAPagar_E") Is DBNull.Value Then
                        .FlMContasAPagarE = dr("FlMContasAPagar_E")
                    Else
                        .FlMContasAPagarE = String.Empty
                    End If

                    If Not dr("FlMContasAPagar_I") Is DBNull.Value Then
                        .FlMContasAPagarI = dr("FlMContasAPagar_I")
                    Else
                        .FlMContasAPagarI = String.Empty
                    End If

                    ' FlMContasReceberLibJuros_I stands alone with only an _I suffix and follows
                    ' the String.Empty default.
                    If Not dr("FlMContasReceberLibJuros_I") Is DBNull.Value Then
                        .FlMContasReceberLibJurosI = dr("FlMContasReceberLibJuros_I")
                    Else
                        .FlMContasReceberLibJurosI = String.Empty
                    End If

                    ' The CupomFiscal group is another four-column set, read and defaulted
                    ' independently.
                    If Not dr("FlMCupomFiscal_A") Is DBNull.Value Then
                        .FlMCupomFiscalA = dr("FlMCupomFiscal_A")
                    Else
                        .FlMCupomFiscalA = String.Empty
                    End If

                    If Not dr("FlMCupomFiscal_C") Is DBNull.Value Then
                        .FlMCupomFiscalC = dr("FlMCupomFiscal_C")
                    Else
                        .FlMCupomFiscalC = String.Empty
                    End If

                    If Not dr("FlMCupomFiscal_E") Is DBNull.Value Then
                        .FlMCupomFiscalE = dr("FlMCupomFiscal_E")
                    Else
                        .FlMCupomFiscalE = String.Empty
                    End If

                    If Not dr("FlMCupomFiscal_I") Is DBNull.Value Then
                        .FlMCupomFiscalI = dr("FlMCupomFiscal_I")
                    Else
                        .FlMCupomFiscalI = String.Empty
                    End If

                    ' The Despesas group repeats the same layout. A NULL in FlMDespesas_A yields
                    ' an empty FlMDespesasA.
                    If Not dr("FlMDespesas_A") Is DBNull.Value Then
                        .FlMDespesasA = dr("FlMDespesas_A")
                    Else
                        .FlMDespesasA = String.Empty
                    End If

                    If Not dr("FlMDespesas_C") Is DBNull.Value Then
                        .FlMDespesasC = dr("FlMDespesas_C")
                    Else
                        .FlMDespesasC = String.Empty
                    End If

                    If Not dr("FlMDespesas_E") Is DBNull.Value Then
                        .FlMDespesasE = dr("FlMDespesas_E")
                    Else
                        .FlMDespesasE = String.Empty
                    End If

                    If Not dr("FlMDespesas_I") Is DBNull.Value Then
                        .FlMDespesasI = dr("FlMDespesas_I")
                    Else
                        .FlMDespesasI = String.Empty
                    End If

                    ' The Emprestimo group repeats the same layout and the same defaults.
                    If Not dr("FlMEmprestimo_A") Is DBNull.Value Then
                        .FlMEmprestimoA = dr("FlMEmprestimo_A")
                    Else
                        .FlMEmprestimoA = String.Empty
                    End If

                    If Not dr("FlMEmprestimo_C") Is DBNull.Value Then
                        .FlMEmprestimoC = dr("FlMEmprestimo_C")
                    Else
                        .FlMEmprestimoC = String.Empty
                    End If

                    If Not dr("FlMEmprestimo_E") Is DBNull.Value Then
                        .FlMEmprestimoE = dr("FlMEmprestimo_E")
                    Else
                        .FlMEmprestimoE = String.Empty
                    End If

                    If Not dr("FlMEmprestimo_I") Is DBNull.Value Then
                        .FlMEmprestimoI = dr("FlMEmprestimo_I")
                    Else
                        .FlMEmprestimoI = String.Empty
                    End If

                    ' The FecCai group has four columns, and each receives String.Empty when NULL.
                    If Not dr("FlMFecCai_A") Is DBNull.Value Then
                        .FlMFecCaiA = dr("FlMFecCai_A")
                    Else
                        .FlMFecCaiA = String.Empty
                    End If

                    If Not dr("FlMFecCai_C") Is DBNull.Value Then
                        .FlMFecCaiC = dr("FlMFecCai_C")
                    Else
                        .FlMFecCaiC = String.Empty
                    End If

                    If Not dr("FlMFecCai_E") Is DBNull.Value Then
                        .FlMFecCaiE = dr("FlMFecCai_E")
                    Else
                        .FlMFecCaiE = String.Empty
                    End If

                    If Not dr("FlMFecCai_I") Is DBNull.Value Then
                        .FlMFecCaiI = dr("FlMFecCai_I")
                    Else
                        .FlMFecCaiI = String.Empty
                    End If

                    ' The InventarioDeEstoque group uses the four-suffix pattern. It is separate
                    ' from Ic_PermitidoVisualizarEstoqueNoInventario, which is read further down.
                    If Not dr("FlMInventarioDeEstoque_A") Is DBNull.Value Then
                        .FlMInventarioDeEstoqueA = dr("FlMInventarioDeEstoque_A")
                    Else
                        .FlMInventarioDeEstoqueA = String.Empty
                    End If

                    If Not dr("FlMInventarioDeEstoque_C") Is DBNull.Value Then
                        .FlMInventarioDeEstoqueC = dr("FlMInventarioDeEstoque_C")
                    Else
                        .FlMInventarioDeEstoqueC = String.Empty
                    End If

                    If Not dr("FlMInventarioDeEstoque_E") Is DBNull.Value Then
                        .FlMInventarioDeEstoqueE = dr("FlMInventarioDeEstoque_E")
                    Else
                        .FlMInventarioDeEstoqueE = String.Empty
                    End If

                    If Not dr("FlMInventarioDeEstoque_I") Is DBNull.Value Then
                        .FlMInventarioDeEstoqueI = dr("FlMInventarioDeEstoque_I")
                    Else
                        .FlMInventarioDeEstoqueI = String.Empty
                    End If

                    ' The LanBan group has four columns with identical handling.
                    If Not dr("FlMLanBan_A") Is DBNull.Value Then
                        .FlMLanBanA = dr("FlMLanBan_A")
                    Else
                        .FlMLanBanA = String.Empty
                    End If

                    If Not dr("FlMLanBan_C") Is DBNull.Value Then
                        .FlMLanBanC = dr("FlMLanBan_C")
                    Else
                        .FlMLanBanC = String.Empty
                    End If

                    If Not dr("FlMLanBan_E") Is DBNull.Value Then
                        .FlMLanBanE = dr("FlMLanBan_E")
                    Else
                        .FlMLanBanE = String.Empty
                    End If

                    If Not dr("FlMLanBan_I") Is DBNull.Value Then
                        .FlMLanBanI = dr("FlMLanBan_I")
                    Else
                        .FlMLanBanI = String.Empty
                    End If

                    ' FlMLiberarChequeRestricao has no suffix, so the column string and the
                    ' property name are identical here. That is unlike the suffixed groups, where
                    ' the underscore is dropped.
                    If Not dr("FlMLiberarChequeRestricao") Is DBNull.Value Then
                        .FlMLiberarChequeRestricao = dr("FlMLiberarChequeRestricao")
                    Else
                        .FlMLiberarChequeRestricao = String.Empty
                    End If

                    ' The NotaEntrada group and the NotaSaida group that follows each have four
                    ' independent columns.
                    If Not dr("FlMNotaEntrada_A") Is DBNull.Value Then
                        .FlMNotaEntradaA = dr("FlMNotaEntrada_A")
                    Else
                        .FlMNotaEntradaA = String.Empty
                    End If

                    If Not dr("FlMNotaEntrada_C") Is DBNull.Value Then
                        .FlMNotaEntradaC = dr("FlMNotaEntrada_C")
                    Else
                        .FlMNotaEntradaC = String.Empty
                    End If

                    If Not dr("FlMNotaEntrada_E") Is DBNull.Value Then
                        .FlMNotaEntradaE = dr("FlMNotaEntrada_E")
                    Else
                        .FlMNotaEntradaE = String.Empty
                    End If

                    If Not dr("FlMNotaEntrada_I") Is DBNull.Value Then
                        .FlMNotaEntradaI = dr("FlMNotaEntrada_I")
                    Else
                        .FlMNotaEntradaI = String.Empty
                    End If

                    ' If all four NotaSaida columns are NULL, all four properties end as
                    ' String.Empty.
                    If Not dr("FlMNotaSaida_A") Is DBNull.Value Then
                        .FlMNotaSaidaA = dr("FlMNotaSaida_A")
                    Else
                        .FlMNotaSaidaA = String.Empty
                    End If

                    If Not dr("FlMNotaSaida_C") Is DBNull.Value Then
                        .FlMNotaSaidaC = dr("FlMNotaSaida_C")
                    Else
                        .FlMNotaSaidaC = String.Empty
                    End If

                    If Not dr("FlMNotaSaida_E") Is DBNull.Value Then
                        .FlMNotaSaidaE = dr("FlMNotaSaida_E")
                    Else
                        .FlMNotaSaidaE = String.Empty
                    End If

                    If Not dr("FlMNotaSaida_I") Is DBNull.Value Then
                        .FlMNotaSaidaI = dr("FlMNotaSaida_I")
                    Else
                        .FlMNotaSaidaI = String.Empty
                    End If

                    ' The OS group has a two-letter stem. Its properties are FlMOSA, FlMOSC,
                    ' FlMOSE and FlMOSI, formed by simply appending the suffix letter.
                    If Not dr("FlMOS_A") Is DBNull.Value Then
                        .FlMOSA = dr("FlMOS_A")
                    Else
                        .FlMOSA = String.Empty
                    End If

                    If Not dr("FlMOS_C") Is DBNull.Value Then
                        .FlMOSC = dr("FlMOS_C")
                    Else
                        .FlMOSC = String.Empty
                    End If

                    If Not dr("FlMOS_E") Is DBNull.Value Then
                        .FlMOSE = dr("FlMOS_E")
                    Else
                        .FlMOSE = String.Empty
                    End If

                    If Not dr("FlMOS_I") Is DBNull.Value Then
                        .FlMOSI = dr("FlMOS_I")
                    Else
                        .FlMOSI = String.Empty
                    End If

                    ' FlMPagamentos_I is a single _I column. It is separate from Ic_Pagamento_C,
                    ' which is read later.
                    If Not dr("FlMPagamentos_I") Is DBNull.Value Then
                        .FlMPagamentosI = dr("FlMPagamentos_I")
                    Else
                        .FlMPagamentosI = String.Empty
                    End If

                    ' Unlike its string-defaulted neighbours, this column defaults to the number
                    ' 0. Any change to this default must still fit whatever type
                    ' FlMPermitidoAfericoes declares.
                    If Not dr("FlMPermitidoAfericoes") Is DBNull.Value Then
                        .FlMPermitidoAfericoes = dr("FlMPermitidoAfericoes")
                    Else
                        ' A NULL here gives 0, not String.Empty. Code that treats all Fl columns
                        ' alike as strings would therefore not match this one.
                        .FlMPermitidoAfericoes = 0
                    End If

                    ' FlMPosFin_I is another single _I column and is defaulted to String.Empty.
                    If Not dr("FlMPosFin_I") Is DBNull.Value Then
                        .FlMPosFinI = dr("FlMPosFin_I")
                    Else
                        .FlMPosFinI = String.Empty
                    End If

                    ' TraEst is the last FlM four-column group, with the usual defaults.
                    If Not dr("FlMTraEst_A") Is DBNull.Value Then
                        .FlMTraEstA = dr("FlMTraEst_A")
                    Else
                        .FlMTraEstA = String.Empty
                    End If

                    If Not dr("FlMTraEst_C") Is DBNull.Value Then
                        .FlMTraEstC = dr("FlMTraEst_C")
                    Else
                        .FlMTraEstC = String.Empty
                    End If

                    If Not dr("FlMTraEst_E") Is DBNull.Value Then
                        .FlMTraEstE = dr("FlMTraEst_E")
                    Else
                        .FlMTraEstE = String.Empty
                    End If

                    If Not dr("FlMTraEst_I") Is DBNull.Value Then
                        .FlMTraEstI = dr("FlMTraEst_I")
                    Else
                        .FlMTraEstI = String.Empty
                    End If

                    ' A long run of columns follows with no suffix at all, each named
                    ' FlPermitidoRel plus a stem. Every one of them maps to a property of the same
                    ' name and defaults to String.Empty.
                    If Not dr("FlPermitidoRelAbastecimentos") Is DBNull.Value Then
                        .FlPermitidoRelAbastecimentos = dr("FlPermitidoRelAbastecimentos")
                    Else
                        .FlPermitidoRelAbastecimentos = String.Empty
                    End If

                    ' For example, a stored value in FlPermitidoRelAfericoes is copied into
                    ' FlPermitidoRelAfericoes unchanged. This column is distinct from
                    ' FlMPermitidoAfericoes above, which has a numeric default.
                    If Not dr("FlPermitidoRelAfericoes") Is DBNull.Value Then
                        .FlPermitidoRelAfericoes = dr("FlPermitidoRelAfericoes")
                    Else
                        .FlPermitidoRelAfericoes = String.Empty
                    End If

                    If Not dr("FlPermitidoRelCaixaGeral") Is DBNull.Value Then
                        .FlPermitidoRelCaixaGeral = dr("FlPermitidoRelCaixaGeral")
                    Else
                        .FlPermitidoRelCaixaGeral = String.Empty
                    End If

                    If Not dr("FlPermitidoRelCaixasVendasRecebimentos") Is DBNull.Value Then
                        .FlPermitidoRelCaixasVendasRecebimentos = dr("FlPermitidoRelCaixasVendasRecebimentos")
                    Else
                        .FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                    End If

                    If Not dr("FlPermitidoRelCapitalDeGiro") Is DBNull.Value Then
                        .FlPermitidoRelCapitalDeGiro = dr("FlPermitidoRelCapitalDeGiro")
                    Else
                        .FlPermitidoRelCapitalDeGiro = String.Empty
                    End If

                    ' Each FlPermitidoRel column is independent, so a NULL in one report column
                    ' leaves the others untouched.
                    If Not dr("FlPermitidoRelCheques") Is DBNull.Value Then
                        .FlPermitidoRelCheques = dr("FlPermitidoRelCheques")
                    Else
                        .FlPermitidoRelCheques = String.Empty
                    End If

                    If Not dr("FlPermitidoRelClientes") Is DBNull.Value Then
                        .FlPermitidoRelClientes = dr("FlPermitidoRelClientes")
                    Else
                        .FlPermitidoRelClientes = String.Empty
                    End If

                    If Not dr("FlPermitidoRelCompras") Is DBNull.Value Then
                        .FlPermitidoRelCompras = dr("FlPermitidoRelCompras")
                    Else
                        .FlPermitidoRelCompras = String.Empty
                    End If

                    If Not dr("FlPermitidoRelConciliacaoDosTanques") Is DBNull.Value Then
                        .FlPermitidoRelConciliacaoDosTanques = dr("FlPermitidoRelConciliacaoDosTanques")
                    Else
                        .FlPermitidoRelConciliacaoDosTanques = String.Empty
                    End If

                    If Not dr("FlPermitidoRelContasAPagar") Is DBNull.Value Then
                        .FlPermitidoRelContasAPagar = dr("FlPermitidoRelContasAPagar")
                    Else
                        .FlPermitidoRelContasAPagar = String.Empty
                    End If

                    If Not dr("FlPermitidoRelContasAReceber") Is DBNull.Value Then
                        .FlPermitidoRelContasAReceber = dr("FlPermitidoRelContasAReceber")
                    Else
                        .FlPermitidoRelContasAReceber = String.Empty
                    End If

                    ' The lowercase e in FlPermitidoRelControleDeentradas appears in both the
                    ' column string and the property. Both must be kept as written so that they
                    ' match the query and UsuarioBO.
                    If Not dr("FlPermitidoRelControleDeentradas") Is DBNull.Value Then
                        .FlPermitidoRelControleDeentradas = dr("FlPermitidoRelControleDeentradas")
                    Else
                        .FlPermitidoRelControleDeentradas = String.Empty
                    End If

                    If Not dr("FlPermitidoRelCuponsFiscais") Is DBNull.Value Then
                        .FlPermitidoRelCuponsFiscais = dr("FlPermitidoRelCuponsFiscais")
                    Else
                        .FlPermitidoRelCuponsFiscais = String.Empty
                    End If

                    If Not dr("FlPermitidoRelDespesas") Is DBNull.Value Then
                        .FlPermitidoRelDespesas = dr("FlPermitidoRelDespesas")
                    Else
                        .FlPermitidoRelDespesas = String.Empty
                    End If

                    If Not dr("FlPermitidoRelEstoque") Is DBNull.Value Then
                        .FlPermitidoRelEstoque = dr("FlPermitidoRelEstoque")
                    Else
                        .FlPermitidoRelEstoque = String.Empty
                    End If

                    ' FlPermitidoRelEstoqueDeCombustiveis is separate from FlPermitidoRelEstoque
                    ' just above. Each is read under its own name.
                    If Not dr("FlPermitidoRelEstoqueDeCombustiveis") Is DBNull.Value Then
                        .FlPermitidoRelEstoqueDeCombustiveis = dr("FlPermitidoRelEstoqueDeCombustiveis")
                    Else
                        .FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                    End If

                    If Not dr("FlPermitidoRelFaturamento") Is DBNull.Value Then
                        .FlPermitidoRelFaturamento = dr("FlPermitidoRelFaturamento")
                    Else
                        .FlPermitidoRelFaturamento = String.Empty
                    End If

                    If Not dr("FlPermitidoRelHistoricoPrecosCombustiveis") Is DBNull.Value Then
                        .FlPermitidoRelHistoricoPrecosCombustiveis = dr("FlPermitidoRelHistoricoPrecosCombustiveis")
                    Else
                        .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                    End If

                    If Not dr("FlPermitidoRelInadimplencia") Is DBNull.Value Then
                        .FlPermitidoRelInadimplencia = dr("FlPermitidoRelInadimplencia")
                    Else
                        .FlPermitidoRelInadimplencia = String.Empty
                    End If

                    ' FlPermitidoRelLMC is read and defaulted like the other report columns.
                    If Not dr("FlPermitidoRelLMC") Is DBNull.Value Then
                        .FlPermitidoRelLMC = dr("FlPermitidoRelLMC")
                    Else
                        .FlPermitidoRelLMC = String.Empty
                    End If

                    If Not dr("FlPermitidoRelMovimentoDeCombustiveis") Is DBNull.Value Then
                        .FlPermitidoRelMovimentoDeCombustiveis = dr("FlPermitidoRelMovimentoDeCombustiveis")
                    Else
                        .FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                    End If

                    If Not dr("FlPermitidoRelNotasDeEntrada") Is DBNull.Value Then
                        .FlPermitidoRelNotasDeEntrada = dr("FlPermitidoRelNotasDeEntrada")
                    Else
                        .FlPermitidoRelNotasDeEntrada = String.Empty
                    End If

                    If Not dr("FlPermitidoRelNotasDeSaida") Is DBNull.Value Then
                        .FlPermitidoRelNotasDeSaida = dr("FlPermitidoRelNotasDeSaida")
                    Else
                        .FlPermitidoRelNotasDeSaida = String.Empty
                    End If

                    ' FlPermitidoRelPagamentos is another column in the same report series, with
                    ' the same String.Empty default.
                    If Not dr("FlPermitidoRelPagamentos") Is DBNull.Value Then
                        .FlPermitidoRelPagamentos = dr("FlPermitidoRelPagamentos")
                    Else
                        .FlPermitidoRelPagamentos = String.Empty
                    End If

                    If Not dr("FlPermitidoRelPrecoNegociado") Is DBNull.Value Then
                        .FlPermitidoRelPrecoNegociado = dr("FlPermitidoRelPrecoNegociado")
                    Else
                        .FlPermitidoRelPrecoNegociado = String.Empty
                    End If

                    If Not dr("FlPermitidoRelPrecos") Is DBNull.Value Then
                        .FlPermitidoRelPrecos = dr("FlPermitidoRelPrecos")
                    Else
                        .FlPermitidoRelPrecos = String.Empty
                    End If

                    If Not dr("FlPermitidoRelPrecoVendaMargem") Is DBNull.Value Then
                        .FlPermitidoRelPrecoVendaMargem = dr("FlPermitidoRelPrecoVendaMargem")
                    Else
                        .FlPermitidoRelPrecoVendaMargem = String.Empty
                    End If

                    ' The FlPermitidoRel series continues with identical handling until
                    ' FlPermitidoRelVendas.
                    If Not dr("FlPermitidoRelRecebimentoVendas") Is DBNull.Value Then
                        .FlPermitidoRelRecebimentoVendas = dr("FlPermitidoRelRecebimentoVendas")
                    Else
                        .FlPermitidoRelRecebimentoVendas = String.Empty
                    End If

                    If Not dr("FlPermitidoRelSugestaoDeCompra") Is DBNull.Value Then
                        .FlPermitidoRelSugestaoDeCompra = dr("FlPermitidoRelSugestaoDeCompra")
                    Else
                        .FlPermitidoRelSugestaoDeCompra = String.Empty
                    End If

                    If Not dr("FlPermitidoRelVeiculos") Is DBNull.Value Then
                        .FlPermitidoRelVeiculos = dr("FlPermitidoRelVeiculos")
                    Else
                        .FlPermitidoRelVeiculos = String.Empty
                    End If

                    ' FlPermitidoRelVendas is the last of the FlPermitidoRel columns. The next
                    ' block returns to a suffixed name.
                    If Not dr("FlPermitidoRelVendas") Is DBNull.Value Then
                        .FlPermitidoRelVendas = dr("FlPermitidoRelVendas")
                    Else
                        .FlPermitidoRelVendas = String.Empty
                    End If

                    ' FlRBalancete_I is the only FlR-prefixed column, with a single _I suffix and
                    ' the usual String.Empty default.
                    If Not dr("FlRBalancete_I") Is DBNull.Value Then
                        .FlRBalanceteI = dr("FlRBalancete_I")
                    Else
                        .FlRBalanceteI = String.Empty
                    End If

                    ' From here the columns use an Ic_ prefix, and the property names drop that
                    ' underscore: Ic_AlterarCaixaGeral maps to IcAlterarCaixaGeral. Most of these
                    ' still default to String.Empty.
                    If Not dr("Ic_AlterarCaixaGeral") Is DBNull.Value Then
                        .IcAlterarCaixaGeral = dr("Ic_AlterarCaixaGeral")
                    Else
                        .IcAlterarCaixaGeral = String.Empty
                    End If

                    ' The CaixaGeral and CartaFrete columns are named by verb here, not by suffix.
                    ' Each verb has its own column and its own block.
                    If Not dr("Ic_AlterarCartaFrete") Is DBNull.Value Then
                        .IcAlterarCartaFrete = dr("Ic_AlterarCartaFrete")
                    Else
                        .IcAlterarCartaFrete = String.Empty
                    End If

                    If Not dr("Ic_ConsultarCaixaGeral") Is DBNull.Value Then
                        .IcConsultarCaixaGeral = dr("Ic_ConsultarCaixaGeral")
                    Else
                        .IcConsultarCaixaGeral = String.Empty
                    End If

                    If Not dr("Ic_ConsultarCartaFrete") Is DBNull.Value Then
                        .IcConsultarCartaFrete = dr("Ic_ConsultarCartaFrete")
                    Else
                        .IcConsultarCartaFrete = String.Empty
                    End If

                    ' Ic_DefinirLimiteCredito stands alone and gets String.Empty when NULL.
                    If Not dr("Ic_DefinirLimiteCredito") Is DBNull.Value Then
                        .IcDefinirLimiteCredito = dr("Ic_DefinirLimiteCredito")
                    Else
                        .IcDefinirLimiteCredito = String.Empty
                    End If

                    If Not dr("Ic_ExcluirCaixaGeral") Is DBNull.Value Then
                        .IcExcluirCaixaGeral = dr("Ic_ExcluirCaixaGeral")
                    Else
                        .IcExcluirCaixaGeral = String.Empty
                    End If

                    If Not dr("Ic_ExcluirCartaFrete") Is DBNull.Value Then
                        .IcExcluirCartaFrete = dr("Ic_ExcluirCartaFrete")
                    Else
                        .IcExcluirCartaFrete = String.Empty
                    End If

                    ' As elsewhere, each Incluir, Alterar, Consultar and Excluir column is tested
                    ' on its own, so a NULL in one leaves its siblings unchanged.
                    If Not dr("Ic_IncluirCaixaGeral") Is DBNull.Value Then
                        .IcIncluirCaixaGeral = dr("Ic_IncluirCaixaGeral")
                    Else
                        .IcIncluirCaixaGeral = String.Empty
                    End If

                    If Not dr("Ic_IncluirCartaFrete") Is DBNull.Value Then
                        .IcIncluirCartaFrete = dr("Ic_IncluirCartaFrete")
                    Else
                        .IcIncluirCartaFrete = String.Empty
                    End If

                    ' This column defaults to False instead of String.Empty. The default must
                    ' match the property's type, and a NULL here reads afterwards exactly like a
                    ' stored False.
                    If Not dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") Is DBNull.Value Then
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom")
                    Else
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                    End If

                    ' After the Boolean default just above, the Ic_Permitido columns go back to
                    ' String.Empty.
                    If Not dr("Ic_PermitidoConciliarBanco") Is DBNull.Value Then
                        .IcPermitidoConciliarBanco = dr("Ic_PermitidoConciliarBanco")
                    Else
                        .IcPermitidoConciliarBanco = String.Empty
                    End If

                    If Not dr("Ic_PermitidoConciliarCaixaGeral") Is DBNull.Value Then
                        .IcPermitidoConciliarCaixaGeral = dr("Ic_PermitidoConciliarCaixaGeral")
                    Else
                        .IcPermitidoConciliarCaixaGeral = String.Empty
                    End If

                    ' Ic_PermitidoCorrigirValorDasSangrias is a single column with the
                    ' String.Empty default.
                    If Not dr("Ic_PermitidoCorrigirValorDasSangrias") Is DBNull.Value Then
                        .IcPermitidoCorrigirValorDasSangrias = dr("Ic_PermitidoCorrigirValorDasSangrias")
                    Else
                        .IcPermitidoCorrigirValorDasSangrias = String.Empty
                    End If

                    ' The Conciliar and Desconciliar columns for Banco and CaixaGeral are four
                    ' separate columns. Each is defaulted independently.
                    If Not dr("Ic_PermitidoDesconciliarBanco") Is DBNull.Value Then
                        .IcPermitidoDesconciliarBanco = dr("Ic_PermitidoDesconciliarBanco")
                    Else
                        .IcPermitidoDesconciliarBanco = String.Empty
                    End If

                    If Not dr("Ic_PermitidoDesconciliarCaixaGeral") Is DBNull.Value Then
                        .IcPermitidoDesconciliarCaixaGeral = dr("Ic_PermitidoDesconciliarCaixaGeral")
                    Else
                        .IcPermitidoDesconciliarCaixaGeral = String.Empty
                    End If

                    ' Ic_PermitidoVisualizarEstoqueNoInventario is copied as stored, or set to
                    ' String.Empty when NULL.
                    If Not dr("Ic_PermitidoVisualizarEstoqueNoInventario") Is DBNull.Value Then
                        .IcPermitidoVisualizarEstoqueNoInventario = dr("Ic_PermitidoVisualizarEstoqueNoInventario")
                    Else
                        .IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                    End If

                    ' Ic_PermitirConciliarTanques is separate from
                    ' FlPermitidoRelConciliacaoDosTanques, read earlier.
                    If Not dr("Ic_PermitirConciliarTanques") Is DBNull.Value Then
                        .IcPermitirConciliarTanques = dr("Ic_PermitirConciliarTanques")
                    Else
                        .IcPermitirConciliarTanques = String.Empty
                    End If

                    ' Ic_PermitirLancarOutrosDebitosEOutrosCreditos is one column with one
                    ' property.
                    If Not dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") Is DBNull.Value Then
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos")
                    Else
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                    End If

                    If Not dr("Ic_PermitirTransferirEmbalagem") Is DBNull.Value Then
                        .IcPermitirTransferirEmbalagem = dr("Ic_PermitirTransferirEmbalagem")
                    Else
                        .IcPermitirTransferirEmbalagem = String.Empty
                    End If

                    ' This column defaults to the number 0 instead of String.Empty, like
                    ' FlMPermitidoAfericoes. A replacement default must suit the declared type of
                    ' IcPermitirVerAbastecimentoOutrosNoPDV.
                    If Not dr("Ic_PermitirVerAbastecimentoOutrosNoPDV") Is DBNull.Value Then
                        .IcPermitirVerAbastecimentoOutrosNoPDV = dr("Ic_PermitirVerAbastecimentoOutrosNoPDV")
                    Else
                        .IcPermitirVerAbastecimentoOutrosNoPDV = 0
                    End If

                    ' IcSincronizado becomes False for a NULL column. The loaded object cannot
                    ' show whether the database held NULL or a false value.
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' A NULL Nm_Usuario becomes an empty name and not Nothing, so every returned
                    ' user has a non-Nothing NmUsuario.
                    If Not dr("Nm_Usuario") Is DBNull.Value Then
                        .NmUsuario = dr("Nm_Usuario")
                    Else
                        .NmUsuario = String.Empty
                    End If

                    ' The access level defaults to 0 when NULL. A NULL No_NivelAcessoUsuario and a
                    ' stored 0 are therefore indistinguishable in the result.
                    If Not dr("No_NivelAcessoUsuario") Is DBNull.Value Then
                        .NoNivelAcessoUsuario = dr("No_NivelAcessoUsuario")
                    Else
                        .NoNivelAcessoUsuario = 0
                    End If

                    ' The discount rate defaults to 0.0 when NULL. A stored 12.5 is copied as
                    ' 12.5, and a NULL yields 0.0.
                    If Not dr("Tx_MaximoDescontoCF") Is DBNull.Value Then
                        .TxMaximoDescontoCF = dr("Tx_MaximoDescontoCF")
                    Else
                        .TxMaximoDescontoCF = 0.0
                    End If

                    ' The per-item rate uses the same 0.0 default as TxMaximoDescontoCF, and each
                    ' of the two columns is handled independently.
                    If Not dr("Tx_MaximoDescontoItemCF") Is DBNull.Value Then
                        .TxMaximoDescontoItemCF = dr("Tx_MaximoDescontoItemCF")
                    Else
                        .TxMaximoDescontoItemCF = 0.0
                    End If

                    ' Nm_Funcionario must be present in the same result set as the user columns,
                    ' because it is read from the same reader row. A NULL gives an empty name.
                    If Not dr("Nm_Funcionario") Is DBNull.Value Then
                        .NmFuncionario = dr("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    ' Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv is a single column with the
                    ' String.Empty default.
                    If Not dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") Is DBNull.Value Then
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
                    Else
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
                    End If

                    ' The Entregador group is written in C, E, I, A order rather than A, C, E, I.
                    ' Each block still targets only its own column and property.
                    If Not dr("FlMEntregador_C") Is DBNull.Value Then
                        .FlMEntregadorC = dr("FlMEntregador_C")
                    Else
                        .FlMEntregadorC = String.Empty
                    End If

                    If Not dr("FlMEntregador_E") Is DBNull.Value Then
                        .FlMEntregadorE = dr("FlMEntregador_E")
                    Else
                        .FlMEntregadorE = String.Empty
                    End If

                    If Not dr("FlMEntregador_I") Is DBNull.Value Then
                        .FlMEntregadorI = dr("FlMEntregador_I")
                    Else
                        .FlMEntregadorI = String.Empty
                    End If

                    ' FlMEntregador_A is read last within its group. Placing it last makes no
                    ' difference to the value it receives.
                    If Not dr("FlMEntregador_A") Is DBNull.Value Then
                        .FlMEntregadorA = dr("FlMEntregador_A")
                    Else
                        .FlMEntregadorA = String.Empty
                    End If

                    ' Ic_AndamentoPedido and Ic_ParametroFidelidade are single columns, each
                    ' defaulting to String.Empty.
                    If Not dr("Ic_AndamentoPedido") Is DBNull.Value Then
                        .IcAndamentoPedido = dr("Ic_AndamentoPedido")
                    Else
                        .IcAndamentoPedido = String.Empty
                    End If

                    If Not dr("Ic_ParametroFidelidade") Is DBNull.Value Then
                        .IcParametroFidelidade = dr("Ic_ParametroFidelidade")
                    Else
                        .IcParametroFidelidade = String.Empty
                    End If

                    ' The RegraPontuacao group is listed in I, A, C, E order. Like every
                    ' four-suffix group, its members are independent.
                    If Not dr("Ic_RegraPontuacao_I") Is DBNull.Value Then
                        .IcRegraPontuacaoI = dr("Ic_RegraPontuacao_I")
                    Else
                        .IcRegraPontuacaoI = String.Empty
                    End If

                    If Not dr("Ic_RegraPontuacao_A") Is DBNull.Value Then
                        .IcRegraPontuacaoA = dr("Ic_RegraPontuacao_A")
                    Else
                        .IcRegraPontuacaoA = String.Empty
                    End If

                    If Not dr("Ic_RegraPontuacao_C") Is DBNull.Value Then
                        .IcRegraPontuacaoC = dr("Ic_RegraPontuacao_C")
                    Else
                        .IcRegraPontuacaoC = String.Empty
                    End If

                    If Not dr("Ic_RegraPontuacao_E") Is DBNull.Value Then
                        .IcRegraPontuacaoE = dr("Ic_RegraPontuacao_E")
                    Else
                        .IcRegraPontuacaoE = String.Empty
                    End If


                    ' The ClienteFidelidade group follows, again in I, A, C, E order with the
                    ' String.Empty default.
                    If Not dr("Ic_ClienteFidelidade_I") Is DBNull.Value Then
                        .IcClienteFidelidadeI = dr("Ic_ClienteFidelidade_I")
                    Else
                        .IcClienteFidelidadeI = String.Empty
                    End If

                    If Not dr("Ic_ClienteFidelidade_A") Is DBNull.Value Then
                        .IcClienteFidelidadeA = dr("Ic_ClienteFidelidade_A")
                    Else
                        .IcClienteFidelidadeA = String.Empty
                    End If

                    If Not dr("Ic_ClienteFidelidade_C") Is DBNull.Value Then
                        .IcClienteFidelidadeC = dr("Ic_ClienteFidelidade_C")
                    Else
                        .IcClienteFidelidadeC = String.Empty
                    End If

                    If Not dr("Ic_ClienteFidelidade_E") Is DBNull.Value Then
                        .IcClienteFidelidadeE = dr("Ic_ClienteFidelidade_E")
                    Else
                        .IcClienteFidelidadeE = String.Empty
                    End If

                    ' The EtiquetaRFID columns map to properties ending in RFIDI, RFIDA, RFIDC and
                    ' RFIDE. The suffix letter is appended directly after RFID.
                    If Not dr("Ic_EtiquetaRFID_I") Is DBNull.Value Then
                        .IcEtiquetaRFIDI = dr("Ic_EtiquetaRFID_I")
                    Else
                        .IcEtiquetaRFIDI = String.Empty
                    End If

                    If Not dr("Ic_EtiquetaRFID_A") Is DBNull.Value Then
                        .IcEtiquetaRFIDA = dr("Ic_EtiquetaRFID_A")
                    Else
                        .IcEtiquetaRFIDA = String.Empty
                    End If

                    If Not dr("Ic_EtiquetaRFID_C") Is DBNull.Value Then
                        .IcEtiquetaRFIDC = dr("Ic_EtiquetaRFID_C")
                    Else
                        .IcEtiquetaRFIDC = String.Empty
                    End If

                    If Not dr("Ic_EtiquetaRFID_E") Is DBNull.Value Then
                        .IcEtiquetaRFIDE = dr("Ic_EtiquetaRFID_E")
                    Else
                        .IcEtiquetaRFIDE = String.Empty
                    End If

                    ' The PontosFidelidade group has four columns in I, A, C, E order.
                    If Not dr("Ic_PontosFidelidade_I") Is DBNull.Value Then
                        .IcPontosFidelidadeI = dr("Ic_PontosFidelidade_I")
                    Else
                        .IcPontosFidelidadeI = String.Empty
                    End If

                    If Not dr("Ic_PontosFidelidade_A") Is DBNull.Value Then
                        .IcPontosFidelidadeA = dr("Ic_PontosFidelidade_A")
                    Else
                        .IcPontosFidelidadeA = String.Empty
                    End If

                    If Not dr("Ic_PontosFidelidade_C") Is DBNull.Value Then
                        .IcPontosFidelidadeC = dr("Ic_PontosFidelidade_C")
                    Else
                        .IcPontosFidelidadeC = String.Empty
                    End If

                    If Not dr("Ic_PontosFidelidade_E") Is DBNull.Value Then
                        .IcPontosFidelidadeE = dr("Ic_PontosFidelidade_E")
                    Else
                        .IcPontosFidelidadeE = String.Empty
                    End If

                    ' The ResgateFidelidade group is another four-column set with identical
                    ' handling.
                    If Not dr("Ic_ResgateFidelidade_I") Is DBNull.Value Then
                        .IcResgateFidelidadeI = dr("Ic_ResgateFidelidade_I")
                    Else
                        .IcResgateFidelidadeI = String.Empty
                    End If

                    If Not dr("Ic_ResgateFidelidade_A") Is DBNull.Value Then
                        .IcResgateFidelidadeA = dr("Ic_ResgateFidelidade_A")
                    Else
                        .IcResgateFidelidadeA = String.Empty
                    End If

                    If Not dr("Ic_ResgateFidelidade_C") Is DBNull.Value Then
                        .IcResgateFidelidadeC = dr("Ic_ResgateFidelidade_C")
                    Else
                        .IcResgateFidelidadeC = String.Empty
                    End If

                    If Not dr("Ic_ResgateFidelidade_E") Is DBNull.Value Then
                        .IcResgateFidelidadeE = dr("Ic_ResgateFidelidade_E")
                    Else
                        .IcResgateFidelidadeE = String.Empty
                    End If

                    ' The Brinde group is the last of the groups listed in I, A, C, E order.
                    If Not dr("Ic_Brinde_I") Is DBNull.Value Then
                        .IcBrindeI = dr("Ic_Brinde_I")
                    Else
                        .IcBrindeI = String.Empty
                    End If

                    If Not dr("Ic_Brinde_A") Is DBNull.Value Then
                        .IcBrindeA = dr("Ic_Brinde_A")
                    Else
                        .IcBrindeA = String.Empty
                    End If

                    If Not dr("Ic_Brinde_C") Is DBNull.Value Then
                        .IcBrindeC = dr("Ic_Brinde_C")
                    Else
                        .IcBrindeC = String.Empty
                    End If

                    If Not dr("Ic_Brinde_E") Is DBNull.Value Then
                        .IcBrindeE = dr("Ic_Brinde_E")
                    Else
                        .IcBrindeE = String.Empty
                    End If

                    ' Ds_VariavelDeAmbiente is a text column copied as stored, or set to
                    ' String.Empty when NULL. No parsing or interpretation happens in this method.
                    If Not dr("Ds_VariavelDeAmbiente") Is DBNull.Value Then
                        .DsVariavelDeAmbiente = dr("Ds_VariavelDeAmbiente")
                    Else
                        .DsVariavelDeAmbiente = String.Empty
                    End If

                    ' Ic_Abastecimento_C exists only with the _C suffix.
                    If Not dr("Ic_Abastecimento_C") Is DBNull.Value Then
                        .IcAbastecimentoC = dr("Ic_Abastecimento_C")
                    Else
                        .IcAbastecimentoC = String.Empty
                    End If

                    If Not dr("Ic_Adquirente_A") Is DBNull.Value Then
                        .IcAdquirenteA = dr("Ic_Adquirente_A")
                    Else
                        .IcAdquirenteA = String.Empty
                    End If

                    If Not dr("Ic_Adquirente_C") Is DBNull.Value Then
                        .IcAdquirenteC = dr("Ic_Adquirente_C")
                    Else
                        .IcAdquirenteC = String.Empty
                    End If

                    If Not dr("Ic_Adquirente_E") Is DBNull.Value Then
                        .IcAdquirenteE = dr("Ic_Adquirente_E")
                    Else
                        .IcAdquirenteE = String.Empty
                    End If

                    If Not dr("Ic_Adquirente_I") Is DBNull.Value Then
                        .IcAdquirenteI = dr("Ic_Adquirente_I")
                    Else
                        .IcAdquirenteI = String.Empty
                    End If

                    ' The ChequeTroco group has four independent columns with the usual defaults.
                    If Not dr("Ic_ChequeTroco_A") Is DBNull.Value Then
                        .IcChequeTrocoA = dr("Ic_ChequeTroco_A")
                    Else
                        .IcChequeTrocoA = String.Empty
                    End If

                    If Not dr("Ic_ChequeTroco_C") Is DBNull.Value Then
                        .IcChequeTrocoC = dr("Ic_ChequeTroco_C")
                    Else
                        .IcChequeTrocoC = String.Empty
                    End If

                    If Not dr("Ic_ChequeTroco_E") Is DBNull.Value Then
                        .IcChequeTrocoE = dr("Ic_ChequeTroco_E")
                    Else
                        .IcChequeTrocoE = String.Empty
                    End If

                    If Not dr("Ic_ChequeTroco_I") Is DBNull.Value Then
                        .IcChequeTrocoI = dr("Ic_ChequeTroco_I")
                    Else
                        .IcChequeTrocoI = String.Empty
                    End If

                    ' ConciliacaoCartao has only _A and _C columns, so there are no
                    ' IcConciliacaoCartaoE or IcConciliacaoCartaoI properties to fill.
                    If Not dr("Ic_ConciliacaoCartao_A") Is DBNull.Value Then
                        .IcConciliacaoCartaoA = dr("Ic_ConciliacaoCartao_A")
                    Else
                        .IcConciliacaoCartaoA = String.Empty
                    End If

                    If Not dr("Ic_ConciliacaoCartao_C") Is DBNull.Value Then
                        .IcConciliacaoCartaoC = dr("Ic_ConciliacaoCartao_C")
                    Else
                        .IcConciliacaoCartaoC = String.Empty
                    End If

                    ' The Ctrc group has a full set of four columns.
                    If Not dr("Ic_Ctrc_A") Is DBNull.Value Then
                        .IcCtrcA = dr("Ic_Ctrc_A")
                    Else
                        .IcCtrcA = String.Empty
                    End If

                    If Not dr("Ic_Ctrc_C") Is DBNull.Value Then
                        .IcCtrcC = dr("Ic_Ctrc_C")
                    Else
                        .IcCtrcC = String.Empty
                    End If

                    If Not dr("Ic_Ctrc_E") Is DBNull.Value Then
                        .IcCtrcE = dr("Ic_Ctrc_E")
                    Else
                        .IcCtrcE = String.Empty
                    End If

                    If Not dr("Ic_Ctrc_I") Is DBNull.Value Then
                        .IcCtrcI = dr("Ic_Ctrc_I")
                    Else
                        .IcCtrcI = String.Empty
                    End If

                    ' The Deposito group follows the usual pattern, and each NULL becomes
                    ' String.Empty.
                    If Not dr("Ic_Deposito_A") Is DBNull.Value Then
                        .IcDepositoA = dr("Ic_Deposito_A")
                    Else
                        .IcDepositoA = String.Empty
                    End If

                    If Not dr("Ic_Deposito_C") Is DBNull.Value Then
                        .IcDepositoC = dr("Ic_Deposito_C")
                    Else
                        .IcDepositoC = String.Empty
                    End If

                    If Not dr("Ic_Deposito_E") Is DBNull.Value Then
                        .IcDepositoE = dr("Ic_Deposito_E")
                    Else
                        .IcDepositoE = String.Empty
                    End If

                    If Not dr("Ic_Deposito_I") Is DBNull.Value Then
                        .IcDepositoI = dr("Ic_Deposito_I")
                    Else
                        .IcDepositoI = String.Empty
                    End If

                    ' Ic_Estoque_C exists only with the _C suffix.
                    If Not dr("Ic_Estoque_C") Is DBNull.Value Then
                        .IcEstoqueC = dr("Ic_Estoque_C")
                    Else
                        .IcEstoqueC = String.Empty
                    End If

                    ' EventoFolhaPagamento and FolhaPagamento, read a little further down, are
                    ' separate groups of four columns each.
                    If Not dr("Ic_EventoFolhaPagamento_A") Is DBNull.Value Then
                        .IcEventoFolhaPagamentoA = dr("Ic_EventoFolhaPagamento_A")
                    Else
                        .IcEventoFolhaPagamentoA = String.Empty
                    End If

                    If Not dr("Ic_EventoFolhaPagamento_C") Is DBNull.Value Then
                        .IcEventoFolhaPagamentoC = dr("Ic_EventoFolhaPagamento_C")
                    Else
                        .IcEventoFolhaPagamentoC = String.Empty
                    End If

                    If Not dr("Ic_EventoFolhaPagamento_E") Is DBNull.Value Then
                        .IcEventoFolhaPagamentoE = dr("Ic_EventoFolhaPagamento_E")
                    Else
                        .IcEventoFolhaPagamentoE = String.Empty
                    End If

                    If Not dr("Ic_EventoFolhaPagamento_I") Is DBNull.Value Then
                        .IcEventoFolhaPagamentoI = dr("Ic_EventoFolhaPagamento_I")
                    Else
                        .IcEventoFolhaPagamentoI = String.Empty
                    End If

                    ' Ic_ExportacaoArquivoFiscal is a single unsuffixed column.
                    If Not dr("Ic_ExportacaoArquivoFiscal") Is DBNull.Value Then
                        .IcExportacaoArquivoFiscal = dr("Ic_ExportacaoArquivoFiscal")
                    Else
                        .IcExportacaoArquivoFiscal = String.Empty
                    End If

                    ' The FolhaPagamento group has four columns, each defaulted independently.
                    If Not dr("Ic_FolhaPagamento_A") Is DBNull.Value Then
                        .IcFolhaPagamentoA = dr("Ic_FolhaPagamento_A")
                    Else
                        .IcFolhaPagamentoA = String.Empty
                    End If

                    If Not dr("Ic_FolhaPagamento_C") Is DBNull.Value Then
                        .IcFolhaPagamentoC = dr("Ic_FolhaPagamento_C")
                    Else
                        .IcFolhaPagamentoC = String.Empty
                    End If

                    If Not dr("Ic_FolhaPagamento_E") Is DBNull.Value Then
                        .IcFolhaPagamentoE = dr("Ic_FolhaPagamento_E")
                    Else
                        .IcFolhaPagamentoE = String.Empty
                    End If

                    If Not dr("Ic_FolhaPagamento_I") Is DBNull.Value Then
                        .IcFolhaPagamentoI = dr("Ic_FolhaPagamento_I")
                    Else
                        .IcFolhaPagamentoI = String.Empty
                    End If

                    ' GradeComissao has only _A and _C columns.
                    If Not dr("Ic_GradeComissao_A") Is DBNull.Value Then
                        .IcGradeComissaoA = dr("Ic_GradeComissao_A")
                    Else
                        .IcGradeComissaoA = String.Empty
                    End If

                    If Not dr("Ic_GradeComissao_C") Is DBNull.Value Then
                        .IcGradeComissaoC = dr("Ic_GradeComissao_C")
                    Else
                        .IcGradeComissaoC = String.Empty
                    End If

                    ' Ic_Haver_C, Ic_Inadimplencia_C and the unsuffixed
                    ' Ic_InformacoesGerenciaisEResultado are single columns with the String.Empty
                    ' default.
                    If Not dr("Ic_Haver_C") Is DBNull.Value Then
                        .IcHaverC = dr("Ic_Haver_C")
                    Else
                        .IcHaverC = String.Empty
                    End If

                    If Not dr("Ic_Inadimplencia_C") Is DBNull.Value Then
                        .IcInadimplenciaC = dr("Ic_Inadimplencia_C")
                    Else
                        .IcInadimplenciaC = String.Empty
                    End If

                    If Not dr("Ic_InformacoesGerenciaisEResultado") Is DBNull.Value Then
                        .IcInformacoesGerenciaisEResultado = dr("Ic_InformacoesGerenciaisEResultado")
                    Else
                        .IcInformacoesGerenciaisEResultado = String.Empty
                    End If

                    ' The LancamentoPontoProgramaFidelidade group has four columns. It is separate
                    ' from the PontosFidelidade group read earlier.
                    If Not dr("Ic_LancamentoPontoProgramaFidelidade_A") Is DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeA = dr("Ic_LancamentoPontoProgramaFidelidade_A")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeA = String.Empty
                    End If

                    If Not dr("Ic_LancamentoPontoProgramaFidelidade_C") Is DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeC = dr("Ic_LancamentoPontoProgramaFidelidade_C")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeC = String.Empty
                    End If

                    If Not dr("Ic_LancamentoPontoProgramaFidelidade_E") Is DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeE = dr("Ic_LancamentoPontoProgramaFidelidade_E")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeE = String.Empty
                    End If

                    If Not dr("Ic_LancamentoPontoProgramaFidelidade_I") Is DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeI = dr("Ic_LancamentoPontoProgramaFidelidade_I")
                    Else
                        .IcLancamentoPontoProgramaFidelidadeI = String.Empty
                    End If

                    ' Ic_MovimentoCombustivel_C exists only with the _C suffix.
                    If Not dr("Ic_MovimentoCombustivel_C") Is DBNull.Value Then
                        .IcMovimentoCombustivelC = dr("Ic_MovimentoCombustivel_C")
                    Else
                        .IcMovimentoCombustivelC = String.Empty
                    End If

                    If Not dr("Ic_NegociacaoPreco_A") Is DBNull.Value Then
                        .IcNegociacaoPrecoA = dr("Ic_NegociacaoPreco_A")
                    Else
                        .IcNegociacaoPrecoA = String.Empty
                    End If

                    If Not dr("Ic_NegociacaoPreco_C") Is DBNull.Value Then
                        .IcNegociacaoPrecoC = dr("Ic_NegociacaoPreco_C")
                    Else
                        .IcNegociacaoPrecoC = String.Empty
                    End If

                    If Not dr("Ic_NegociacaoPreco_E") Is DBNull.Value Then
                        .IcNegociacaoPrecoE = dr("Ic_NegociacaoPreco_E")
                    Else
                        .IcNegociacaoPrecoE = String.Empty
                    End If

                    If Not dr("Ic_NegociacaoPreco_I") Is DBNull.Value Then
                        .IcNegociacaoPrecoI = dr("Ic_NegociacaoPreco_I")
                    Else
                        .IcNegociacaoPrecoI = String.Empty
                    End If

                    ' Ic_Pagamento_C, Ic_Preco_C and Ic_Recebimento_C are each single _C columns.
                    If Not dr("Ic_Pagamento_C") Is DBNull.Value Then
                        .IcPagamentoC = dr("Ic_Pagamento_C")
                    Else
                        .IcPagamentoC = String.Empty
                    End If

                    If Not dr("Ic_Preco_C") Is DBNull.Value Then
                        .IcPrecoC = dr("Ic_Preco_C")
                    Else
                        .IcPrecoC = String.Empty
                    End If

                    If Not dr("Ic_Recebimento_C") Is DBNull.Value Then
                        .IcRecebimentoC = dr("Ic_Recebimento_C")
                    Else
                        .IcRecebimentoC = String.Empty
                    End If

                    ' The Receita group has four columns with the usual defaults.
                    If Not dr("Ic_Receita_A") Is DBNull.Value Then
                        .IcReceitaA = dr("Ic_Receita_A")
                    Else
                        .IcReceitaA = String.Empty
                    End If

                    If Not dr("Ic_Receita_C") Is DBNull.Value Then
                        .IcReceitaC = dr("Ic_Receita_C")
                    Else
                        .IcReceitaC = String.Empty
                    End If

                    If Not dr("Ic_Receita_E") Is DBNull.Value Then
                        .IcReceitaE = dr("Ic_Receita_E")
                    Else
                        .IcReceitaE = String.Empty
                    End If

                    If Not dr("Ic_Receita_I") Is DBNull.Value Then
                        .IcReceitaI = dr("Ic_Receita_I")
                    Else
                        .IcReceitaI = String.Empty
                    End If

                    ' The ResgateCheque group is a four-column set, separate from ChequeTroco.
                    If Not dr("Ic_ResgateCheque_A") Is DBNull.Value Then
                        .IcResgateChequeA = dr("Ic_ResgateCheque_A")
                    Else
                        .IcResgateChequeA = String.Empty
                    End If

                    If Not dr("Ic_ResgateCheque_C") Is DBNull.Value Then
                        .IcResgateChequeC = dr("Ic_ResgateCheque_C")
                    Else
                        .IcResgateChequeC = String.Empty
                    End If

                    If Not dr("Ic_ResgateCheque_E") Is DBNull.Value Then
                        .IcResgateChequeE = dr("Ic_ResgateCheque_E")
                    Else
                        .IcResgateChequeE = String.Empty
                    End If

                    If Not dr("Ic_ResgateCheque_I") Is DBNull.Value Then
                        .IcResgateChequeI = dr("Ic_ResgateCheque_I")
                    Else
                        .IcResgateChequeI = String.Empty
                    End If

                    ' Ic_Resultado_C is a single _C column.
                    If Not dr("Ic_Resultado_C") Is DBNull.Value Then
                        .IcResultadoC = dr("Ic_Resultado_C")
                    Else
                        .IcResultadoC = String.Empty
                    End If

                    ' The Saque group is the last four-suffix group in the method.
                    If Not dr("Ic_Saque_A") Is DBNull.Value Then
                        .IcSaqueA = dr("Ic_Saque_A")
                    Else
                        .IcSaqueA = String.Empty
                    End If

                    If Not dr("Ic_Saque_C") Is DBNull.Value Then
                        .IcSaqueC = dr("Ic_Saque_C")
                    Else
                        .IcSaqueC = String.Empty
                    End If

                    If Not dr("Ic_Saque_E") Is DBNull.Value Then
                        .IcSaqueE = dr("Ic_Saque_E")
                    Else
                        .IcSaqueE = String.Empty
                    End If

                    If Not dr("Ic_Saque_I") Is DBNull.Value Then
                        .IcSaqueI = dr("Ic_Saque_I")
                    Else
                        .IcSaqueI = String.Empty
                    End If

                    ' The day limit defaults to 0 when NULL. A stored 30 is copied as 30, and a
                    ' NULL gives 0, the same as a stored zero.
                    If Not dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce") Is DBNull.Value Then
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce")
                    Else
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                    End If

                    ' The FechamentoCartao columns are named by verb (Incluir, Alterar, Consultar,
                    ' Excluir) instead of by suffix, like the CaixaGeral and CartaFrete columns
                    ' earlier.
                    If Not dr("Ic_IncluirFechamentoCartao") Is DBNull.Value Then
                        .IcIncluirFechamentoCartao = dr("Ic_IncluirFechamentoCartao")
                    Else
                        .IcIncluirFechamentoCartao = String.Empty
                    End If

                    If Not dr("Ic_AlterarFechamentoCartao") Is DBNull.Value Then
                        .IcAlterarFechamentoCartao = dr("Ic_AlterarFechamentoCartao")
                    Else
                        .IcAlterarFechamentoCartao = String.Empty
                    End If

                    If Not dr("Ic_ConsultarFechamentoCartao") Is DBNull.Value Then
                        .IcConsultarFechamentoCartao = dr("Ic_ConsultarFechamentoCartao")
                    Else
                        .IcConsultarFechamentoCartao = String.Empty
                    End If

                    If Not dr("Ic_ExcluirFechamentoCartao") Is DBNull.Value Then
                        .IcExcluirFechamentoCartao = dr("Ic_ExcluirFechamentoCartao")
                    Else
                        .IcExcluirFechamentoCartao = String.Empty
                    End If

                    ' Ic_ExcluirItemDeNfce, Ic_CancelarNfce and Ic_InutilizarNfce are three
                    ' separate single columns, each with the String.Empty default.
                    If Not dr("Ic_ExcluirItemDeNfce") Is DBNull.Value Then
                        .IcExcluirItemDeNfce = dr("Ic_ExcluirItemDeNfce")
                    Else
                        .IcExcluirItemDeNfce = String.Empty
                    End If

                    If Not dr("Ic_CancelarNfce") Is DBNull.Value Then
                        .IcCancelarNfce = dr("Ic_CancelarNfce")
                    Else
                        .IcCancelarNfce = String.Empty
                    End If

                    If Not dr("Ic_InutilizarNfce") Is DBNull.Value Then
                        .IcInutilizarNfce = dr("Ic_InutilizarNfce")
                    Else
                        .IcInutilizarNfce = String.Empty
                    End If

                    ' Ic_PermitidoInformarDataAberturaCaixaNoGerencial is a single column with the
                    ' String.Empty default.
                    If Not dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") Is DBNull.Value Then
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial")
                    Else
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
                    End If

                    ' NoCheckSum is copied exactly as stored, and this method neither computes nor
                    ' verifies it. A NULL becomes 0.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The object is added only after every column above has been assigned. If any
                ' lookup or conversion throws midway, that half-filled object never reaches the
                ' list.
                lstUsuarioBO.Add(o)

            Loop

        Catch ex As Exception

            ' Every failure ends here and propagates to the caller: a refused consult, a DAL
            ' error, a missing column or a failed conversion. Because the exception leaves the
            ' method, any rows already added to the list are never returned.
            Throw ex

        Finally

            ' The Finally block runs on success and on failure alike. The Nothing test covers
            ' failures that happen before the DAL returned a reader.
            If Not dr Is Nothing Then
                ' Closing here frees the reader even when a conversion error stopped the loop
                ' halfway through a row.
                dr.Close()
            End If

        End Try

        ' This line is reached only when no exception was raised. The list holds one UsuarioBO per
        ' row read, or none when the query matched nothing.
        Return lstUsuarioBO

    End Function

End Class
