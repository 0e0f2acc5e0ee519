' Loads one user, with that user's stored permission settings, into a new UsuarioBO for a given
' person code. The Friend function _obter rejects a zero code, gets an IUsuarioDAL from
' FabricaDeDados, asks it for a DbDataReader through _obterUsuario, and copies the first row
' column by column onto a new object built with the caller's BDados. Each column goes through the
' same null test: DBNull becomes a fixed default, and anything else is converted with CType to the
' property's type. The reader is closed in Finally, and the caller gets back either the filled
' object or Nothing.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Criptografia
Imports System.Data.Common
Imports Newtonsoft.Json

Partial Public Class UsuarioBO


#Region "Métodos internos"

#Region "_obter"
    ''' <summary>
    ''' Builds one UsuarioBO from the first row the data layer returns for the given person code,
    ''' with user name and employee code as extra optional arguments. It returns Nothing when no row
    ''' comes back. CdPessoaUsuaria is declared ByRef, but this body only reads it and never assigns
    ''' it.
    ''' </summary>
    Friend Function _obter(ByVal BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, Optional ByVal NmUsuario As String = "", Optional ByVal CdFuncionario As Int32 = 0) As UsuarioBO
        ' Zero is rejected before any database call, so the data layer is never asked for code 0.
        ' A negative code passes this check. NmUsuario and CdFuncionario are passed on unchanged,
        ' with their defaults "" and 0 when omitted.
        If CdPessoaUsuaria = 0 Then
            ' The guard sits before the Try, so this exception skips the Catch and Finally below,
            ' and no reader exists yet that would need closing. It is a plain Exception, so a
            ' caller can tell it apart from data-layer errors only by its message text. For
            ' example, _obter(bd, 0) stops here, while _obter(bd, -7) goes on and queries the data
            ' layer with -7.
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If

        ' A data-access object is obtained from the factory on each call; which implementation it
        ' returns is decided by FabricaDeDados.
        Dim objDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
        ' Declared before the Try because both the mapping inside the Try and the Finally block
        ' after it use the same reader. A variable declared inside the Try would be out of scope
        ' in Finally, and the reader could not be closed there.
        Dim dr As DbDataReader = Nothing
        ' The local has the same name as the class. It stays Nothing unless a row is read. It is
        ' declared outside the Try so that it is still in scope at the Return after End Try, which
        ' is the only place where the method hands back a value.
        Dim UsuarioBO As UsuarioBO = Nothing
        ' One Try covers both the data-layer call and the field mapping. A connection or query
        ' failure and a bad column value therefore leave the method by the same route, and in both
        ' cases the reader is closed if it was obtained.
        Try
            ' All fields below come from this single reader, and nothing is read from any other
            ' source.
            dr = objDAL._obterUsuario(BDados, CdPessoaUsuaria, NmUsuario, CdFuncionario)

            ' Only the first row is read. With no row the method returns Nothing instead of
            ' throwing, so callers must test the result for Nothing. Any further rows stay unread
            ' and are dropped when the reader is closed in Finally.
            If dr.Read Then
                ' The object is created only after a row exists, so an empty user is never built.
                ' It receives the caller's BDados.
                UsuarioBO = New UsuarioBO(BDados)
                ' _obter is an instance method, but the With target is the new object. The dotted
                ' assignments below therefore fill the returned instance and leave Me untouched. A
                ' caller that wants the loaded data on an existing instance has to copy it from
                ' the returned object.
                With UsuarioBO
                    ' Every field below follows the same rule. DBNull maps to a default (0, False
                    ' or String.Empty), and any other value goes through CType to the property's
                    ' type. A column the result set does not contain makes the indexer throw, so
                    ' every name read here must appear in the row _obterUsuario returns. For these
                    ' fields, a stored default and a null end up identical.
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        ' CType from the boxed column value to Int32 follows VB conversion rules.
                        ' A smallint or bigint value converts as long as it fits in Int32. A
                        ' decimal value is rounded to the nearest even integer, so 2.5 becomes 2
                        ' and 3.5 becomes 4. A value outside the Int32 range throws and aborts the
                        ' whole load through the Catch.
                        .CdFuncionario = CType(dr("Cd_Funcionario"), Int32)
                    Else
                        ' A null employee code becomes 0. That is the same value the optional
                        ' CdFuncionario parameter uses as its default, so a loaded 0 and "no
                        ' employee given" look alike.
                        .CdFuncionario = 0
                    End If
                    ' The person code is taken from the row rather than from the argument, so the
                    ' object holds what the database returned.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' The property is taken from the row and is not reconciled with the
                        ' argument. If the data layer returns a row whose code differs from the
                        ' one passed in, a caller that compares the object's code with its own
                        ' variable will see the difference.
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32)
                    Else
                        ' Zero here is the same value the guard at the top refuses. If the column
                        ' was null and this object's CdPessoaUsuaria is later passed back into
                        ' _obter, the call throws the "no code given" exception instead of
                        ' querying.
                        .CdPessoaUsuaria = 0
                    End If
                    ' CdUsuario is read independently of CdPessoaUsuaria, and the two are not
                    ' compared with each other here.
                    If dr("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = CType(dr("Cd_Usuario"), Int32)
                    Else
                        ' The object is not Nothing in this branch, because a row was read. A
                        ' caller that needs a usable user code must therefore test CdUsuario for 0
                        ' as well as testing the result for Nothing.
                        .CdUsuario = 0
                    End If
                    ' The stored credential string is assigned as read. This method neither
                    ' decrypts it nor compares it with anything.
                    If dr("Ds_CriptoSenha") IsNot DBNull.Value Then
                        ' CType to String on a value that is already a String keeps the text
                        ' unchanged. No Trim is applied, so any padding the database returns for a
                        ' fixed-length column stays in the property. For example, "ab  " is kept
                        ' as four characters.
                        .DsCriptoSenha = CType(dr("Ds_CriptoSenha"), String)
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If dr("Fl_DescontoAbastecimento") IsNot DBNull.Value Then
                        ' CType to String accepts more than text columns. A bit value arrives as a
                        ' Boolean and becomes "True" or "False", and a number becomes its digits,
                        ' so an integer 1 becomes "1". Code that tests this flag must compare
                        ' against whatever text the column type produces.
                        .FlDescontoAbastecimento = CType(dr("Fl_DescontoAbastecimento"), String)
                    Else
                        .FlDescontoAbastecimento = String.Empty
                    End If
                    ' From here on, the Fl and Ic permission columns are kept as the exact strings
                    ' stored, and this method interprets none of them. A module usually has four
                    ' columns with the suffixes _A, _C, _E and _I, each read on its own. A null in
                    ' one of them does not affect the others.
                    If dr("FlCBancos_A") IsNot DBNull.Value Then
                        ' From here on, each block looks up its column twice: once for the DBNull
                        ' test and once for the value. Both lookups must use the same string. If
                        ' an edit changes only one, the test checks one column while the value
                        ' comes from another, and a null in the second column could reach CType.
                        .FlCBancosA = CType(dr("FlCBancos_A"), String)
                    Else
                        .FlCBancosA = String.Empty
                    End If
                    ' This column string begins FlcBancos with a lower-case c, while FlCBancos_A
                    ' above uses an upper-case C. VB identifiers ignore case, so FlcBancosC and
                    ' FlCBancosC name the same property. The column string, however, is handed to
                    ' the reader exactly as written.
                    If dr("FlcBancos_C") IsNot DBNull.Value Then
                        .FlcBancosC = CType(dr("FlcBancos_C"), String)
                    Else
                        .FlcBancosC = String.Empty
                    End If
                    ' Of the four FlCBancos columns, _C and _E are spelt Flc and _A and _I are
                    ' spelt FlC. Whether the reader resolves both spellings depends on the names
                    ' the data layer's result set actually carries.
                    If dr("FlcBancos_E") IsNot DBNull.Value Then
                        .FlcBancosE = CType(dr("FlcBancos_E"), String)
                    Else
                        .FlcBancosE = String.Empty
                    End If
                    ' The four FlCBancos columns are read separately. A row can carry a value in
                    ' _I while _A, _C and _E are null. The object then holds that value next to
                    ' three empty strings, and nothing here derives one column from another.
                    If dr("FlCBancos_I") IsNot DBNull.Value Then
                        .FlCBancosI = CType(dr("FlCBancos_I"), String)
                    Else
                        .FlCBancosI = String.Empty
                    End If
                    ' Property names follow the column names with the underscores removed, so
                    ' FlCBicos_A fills FlCBicosA. A new column added to the query reaches the
                    ' object only when it has a matching property and its own If block here.
                    If dr("FlCBicos_A") IsNot DBNull.Value Then
                        .FlCBicosA = CType(dr("FlCBicos_A"), String)
                    Else
                        .FlCBicosA = String.Empty
                    End If
                    If dr("FlCBicos_C") IsNot DBNull.Value Then
                        .FlCBicosC = CType(dr("FlCBicos_C"), String)
                    Else
                        .FlCBicosC = String.Empty
                    End If
                    ' Worked trace: if FlCBicos_E holds "X" and FlCBicos_C is null, the object
                    ' ends with FlCBicosE = "X" and FlCBicosC = "". Neither value influences the
                    ' other or the remaining two columns.
                    If dr("FlCBicos_E") IsNot DBNull.Value Then
                        .FlCBicosE = CType(dr("FlCBicos_E"), String)
                    Else
                        .FlCBicosE = String.Empty
                    End If
                    If dr("FlCBicos_I") IsNot DBNull.Value Then
                        .FlCBicosI = CType(dr("FlCBicos_I"), String)
                    Else
                        .FlCBicosI = String.Empty
                    End If
                    ' All four FlcCarCob columns use the lower-case c spelling in both the column
                    ' string and the property name, so this group is consistent within itself,
                    ' unlike the FlCBancos group above.
                    If dr("FlcCarCob_A") IsNot DBNull.Value Then
                        .FlcCarCobA = CType(dr("FlcCarCob_A"), String)
                    Else
                        .FlcCarCobA = String.Empty
                    End If
                    If dr("FlcCarCob_C") IsNot DBNull.Value Then
                        .FlcCarCobC = CType(dr("FlcCarCob_C"), String)
                    Else
                        .FlcCarCobC = String.Empty
                    End If
                    If dr("FlcCarCob_E") IsNot DBNull.Value Then
                        .FlcCarCobE = CType(dr("FlcCarCob_E"), String)
                    Else
                        .FlcCarCobE = String.Empty
                    End If
                    If dr("FlcCarCob_I") IsNot DBNull.Value Then
                        .FlcCarCobI = CType(dr("FlcCarCob_I"), String)
                    Else
                        .FlcCarCobI = String.Empty
                    End If
                    ' Each block reads its column by name rather than by ordinal. The order of the
                    ' columns in the result set therefore does not matter here; only their names
                    ' have to match.
                    If dr("FlCCartao_A") IsNot DBNull.Value Then
                        .FlCCartaoA = CType(dr("FlCCartao_A"), String)
                    Else
                        .FlCCartaoA = String.Empty
                    End If
                    If dr("FlCCartao_C") IsNot DBNull.Value Then
                        .FlCCartaoC = CType(dr("FlCCartao_C"), String)
                    Else
                        .FlCCartaoC = String.Empty
                    End If
                    If dr("FlCCartao_E") IsNot DBNull.Value Then
                        .FlCCartaoE = CType(dr("FlCCartao_E"), String)
                    Else
                        .FlCCartaoE = String.Empty
                    End If
                    If dr("FlCCartao_I") IsNot DBNull.Value Then
                        .FlCCartaoI = CType(dr("FlCCartao_I"), String)
                    Else
                        .FlCCartaoI = String.Empty
                    End If
                    ' FlCCliente is the only module in this part with extra single-column
                    ' permissions right after its four-column group. Those extra columns follow
                    ' immediately below and are read independently of these four.
                    If dr("FlCCliente_A") IsNot DBNull.Value Then
                        .FlCClienteA = CType(dr("FlCCliente_A"), String)
                    Else
                        .FlCClienteA = String.Empty
                    End If
                    If dr("FlCCliente_C") IsNot DBNull.Value Then
                        .FlCClienteC = CType(dr("FlCCliente_C"), String)
                    Else
                        .FlCClienteC = String.Empty
                    End If
                    If dr("FlCCliente_E") IsNot DBNull.Value Then
                        .FlCClienteE = CType(dr("FlCCliente_E"), String)
                    Else
                        .FlCClienteE = String.Empty
                    End If
                    If dr("FlCCliente_I") IsNot DBNull.Value Then
                        .FlCClienteI = CType(dr("FlCCliente_I"), String)
                    Else
                        .FlCClienteI = String.Empty
                    End If
                    If dr("FlcClienteCobBloq_I") IsNot DBNull.Value Then
                        ' This column and the next four exist only in the _I form, with no A, C or
                        ' E counterpart read for them. Each is copied on its own, so a value in
                        ' one says nothing about the others.
                        .FlcClienteCobBloqI = CType(dr("FlcClienteCobBloq_I"), String)
                    Else
                        .FlcClienteCobBloqI = String.Empty
                    End If
                    If dr("FlcClienteCom_I") IsNot DBNull.Value Then
                        .FlcClienteComI = CType(dr("FlcClienteCom_I"), String)
                    Else
                        .FlcClienteComI = String.Empty
                    End If
                    If dr("FlCClienteCred_I") IsNot DBNull.Value Then
                        .FlCClienteCredI = CType(dr("FlCClienteCred_I"), String)
                    Else
                        .FlCClienteCredI = String.Empty
                    End If
                    If dr("FlCClienteLibCredito_I") IsNot DBNull.Value Then
                        .FlCClienteLibCreditoI = CType(dr("FlCClienteLibCredito_I"), String)
                    Else
                        .FlCClienteLibCreditoI = String.Empty
                    End If
                    If dr("FlCClienteLibVendaCupomAssinado_I") IsNot DBNull.Value Then
                        ' The long names follow the same rule as elsewhere in this method:
                        ' FlCClienteLibVendaCupomAssinado_I fills
                        ' FlCClienteLibVendaCupomAssinadoI, which is the column name with the
                        ' underscores dropped.
                        .FlCClienteLibVendaCupomAssinadoI = CType(dr("FlCClienteLibVendaCupomAssinado_I"), String)
                    Else
                        .FlCClienteLibVendaCupomAssinadoI = String.Empty
                    End If
                    If dr("FlCConBan_A") IsNot DBNull.Value Then
                        .FlCConBanA = CType(dr("FlCConBan_A"), String)
                    Else
                        .FlCConBanA = String.Empty
                    End If
                    If dr("FlCConBan_C") IsNot DBNull.Value Then
                        .FlCConBanC = CType(dr("FlCConBan_C"), String)
                    Else
                        .FlCConBanC = String.Empty
                    End If
                    If dr("FlCConBan_E") IsNot DBNull.Value Then
                        .FlCConBanE = CType(dr("FlCConBan_E"), String)
                    Else
                        .FlCConBanE = String.Empty
                    End If
                    If dr("FlCConBan_I") IsNot DBNull.Value Then
                        .FlCConBanI = CType(dr("FlCConBan_I"), String)
                    Else
                        .FlCConBanI = String.Empty
                    End If
                    ' Columns ending in _U hold a single flag for the whole feature, not the
                    ' four-way suffix split, and are read the same way.
                    If dr("FlcCondEspecialPreco_U") IsNot DBNull.Value Then
                        .FlcCondEspecialPrecoU = CType(dr("FlcCondEspecialPreco_U"), String)
                    Else
                        .FlcCondEspecialPrecoU = String.Empty
                    End If
                    If dr("FlCFornecedor_A") IsNot DBNull.Value Then
                        ' Like the groups above, all four FlCFornecedor columns must be present in
                        ' the row even for a user who has none of these rights, because a missing
                        ' column makes the indexer throw rather than read as null.
                        .FlCFornecedorA = CType(dr("FlCFornecedor_A"), String)
                    Else
                        .FlCFornecedorA = String.Empty
                    End If
                    If dr("FlCFornecedor_C") IsNot DBNull.Value Then
                        .FlCFornecedorC = CType(dr("FlCFornecedor_C"), String)
                    Else
                        .FlCFornecedorC = String.Empty
                    End If
                    If dr("FlCFornecedor_E") IsNot DBNull.Value Then
                        .FlCFornecedorE = CType(dr("FlCFornecedor_E"), String)
                    Else
                        .FlCFornecedorE = String.Empty
                    End If
                    If dr("FlCFornecedor_I") IsNot DBNull.Value Then
                        .FlCFornecedorI = CType(dr("FlCFornecedor_I"), String)
                    Else
                        .FlCFornecedorI = String.Empty
                    End If
                    If dr("FlCFuncionario_A") IsNot DBNull.Value Then
                        ' These are permission flags read from their own columns. They are
                        ' separate from CdFuncionario and NmFuncionario, which are loaded from
                        ' Cd_Funcionario and Nm_Funcionario in the same row.
                        .FlCFuncionarioA = CType(dr("FlCFuncionario_A"), String)
                    Else
                        .FlCFuncionarioA = String.Empty
                    End If
                    If dr("FlCFuncionario_C") IsNot DBNull.Value Then
                        .FlCFuncionarioC = CType(dr("FlCFuncionario_C"), String)
                    Else
                        .FlCFuncionarioC = String.Empty
                    End If
                    If dr("FlCFuncionario_E") IsNot DBNull.Value Then
                        .FlCFuncionarioE = CType(dr("FlCFuncionario_E"), String)
                    Else
                        .FlCFuncionarioE = String.Empty
                    End If
                    If dr("FlCFuncionario_I") IsNot DBNull.Value Then
                        .FlCFuncionarioI = CType(dr("FlCFuncionario_I"), String)
                    Else
                        .FlCFuncionarioI = String.Empty
                    End If
                    If dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I") IsNot DBNull.Value Then
                        ' Only an _I form is read for this flag. Its text is kept as stored and is
                        ' not compared with FlCClienteLibCreditoI above, TxMaximoDescontoCF,
                        ' TxMaximoDescontoItemCF or any other field loaded in this method.
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = CType(dr("FlCLiberarLimiteCreditoAcimaValorPadrao_I"), String)
                    Else
                        .FlCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
                    End If
                    If dr("FlCPonVen_A") IsNot DBNull.Value Then
                        .FlCPonVenA = CType(dr("FlCPonVen_A"), String)
                    Else
                        .FlCPonVenA = String.Empty
                    End If
                    If dr("FlCPonVen_C") IsNot DBNull.Value Then
                        .FlCPonVenC = CType(dr("FlCPonVen_C"), String)
                    Else
                        .FlCPonVenC = String.Empty
                    End If
                    If dr("FlCPonVen_E") IsNot DBNull.Value Then
                        .FlCPonVenE = CType(dr("FlCPonVen_E"), String)
                    Else
                        .FlCPonVenE = String.Empty
                    End If
                    If dr("FlCPonVen_I") IsNot DBNull.Value Then
                        .FlCPonVenI = CType(dr("FlCPonVen_I"), String)
                    Else
                        .FlCPonVenI = String.Empty
                    End If
                    If dr("FlCProdutos_A") IsNot DBNull.Value Then
                        ' The product rights occupy their own four columns and are separate from
                        ' the FlCSecoes columns read next. A value stored for one group therefore
                        ' has no effect on the other when the object is filled.
                        .FlCProdutosA = CType(dr("FlCProdutos_A"), String)
                    Else
                        .FlCProdutosA = String.Empty
                    End If
                    If dr("FlCProdutos_C") IsNot DBNull.Value Then
                        .FlCProdutosC = CType(dr("FlCProdutos_C"), String)
                    Else
                        .FlCProdutosC = String.Empty
                    End If
                    If dr("FlCProdutos_E") IsNot DBNull.Value Then
                        .FlCProdutosE = CType(dr("FlCProdutos_E"), String)
                    Else
                        .FlCProdutosE = String.Empty
                    End If
                    If dr("FlCProdutos_I") IsNot DBNull.Value Then
                        .FlCProdutosI = CType(dr("FlCProdutos_I"), String)
                    Else
                        .FlCProdutosI = String.Empty
                    End If
                    If dr("FlCSecoes_A") IsNot DBNull.Value Then
                        .FlCSecoesA = CType(dr("FlCSecoes_A"), String)
                    Else
                        .FlCSecoesA = String.Empty
                    End If
                    If dr("FlCSecoes_C") IsNot DBNull.Value Then
                        .FlCSecoesC = CType(dr("FlCSecoes_C"), String)
                    Else
                        .FlCSecoesC = String.Empty
                    End If
                    If dr("FlCSecoes_E") IsNot DBNull.Value Then
                        .FlCSecoesE = CType(dr("FlCSecoes_E"), String)
                    Else
                        .FlCSecoesE = String.Empty
                    End If
                    If dr("FlCSecoes_I") IsNot DBNull.Value Then
                        .FlCSecoesI = CType(dr("FlCSecoes_I"), String)
                    Else
                        .FlCSecoesI = String.Empty
                    End If
                    If dr("FlCUsuarios_A") IsNot DBNull.Value Then
                        ' The FlCUsuarios rights are loaded onto the same object as the rest of
                        ' this user's data. This method only stores them; it does not consult them
                        ' before reading or mapping the row.
                        .FlCUsuariosA = CType(dr("FlCUsuarios_A"), String)
                    Else
                        .FlCUsuariosA = String.Empty
                    End If
                    If dr("FlCUsuarios_C") IsNot DBNull.Value Then
                        .FlCUsuariosC = CType(dr("FlCUsuarios_C"), String)
                    Else
                        .FlCUsuariosC = String.Empty
                    End If
                    If dr("FlCUsuarios_E") IsNot DBNull.Value Then
                        .FlCUsuariosE = CType(dr("FlCUsuarios_E"), String)
                    Else
                        .FlCUsuariosE = String.Empty
                    End If
                    If dr("FlCUsuarios_I") IsNot DBNull.Value Then
                        .FlCUsuariosI = CType(dr("FlCUsuarios_I"), String)
                    Else
                        .FlCUsuariosI = String.Empty
                    End If
                    If dr("FlCVeiculos_A") IsNot DBNull.Value Then
                        .FlCVeiculosA = CType(dr("FlCVeiculos_A"), String)
                    Else
                        .FlCVeiculosA = String.Empty
                    End If
                    If dr("FlCVeiculos_C") IsNot DBNull.Value Then
                        .FlCVeiculosC = CType(dr("FlCVeiculos_C"), String)
                    Else
                        .FlCVeiculosC = String.Empty
                    End If
                    If dr("FlCVeiculos_E") IsNot DBNull.Value Then
                        .FlCVeiculosE = CType(dr("FlCVeiculos_E"), String)
                    Else
                        .FlCVeiculosE = String.Empty
                    End If
                    If dr("FlCVeiculos_I") IsNot DBNull.Value Then
                        .FlCVeiculosI = CType(dr("FlCVeiculos_I"), String)
                    Else
                        .FlCVeiculosI = String.Empty
                    End If
                    If dr("FlEFaturamento_U") IsNot DBNull.Value Then
                        .FlEFaturamentoU = CType(dr("FlEFaturamento_U"), String)
                    Else
                        .FlEFaturamentoU = String.Empty
                    End If
                    If dr("FlEFecDiario_A") IsNot DBNull.Value Then
                        .FlEFecDiarioA = CType(dr("FlEFecDiario_A"), String)
                    Else
                        .FlEFecDiarioA = String.Empty
                    End If
                    If dr("FlEFecDiario_C") IsNot DBNull.Value Then
                        .FlEFecDiarioC = CType(dr("FlEFecDiario_C"), String)
                    Else
                        .FlEFecDiarioC = String.Empty
                    End If
                    If dr("FlEFecDiario_E") IsNot DBNull.Value Then
                        .FlEFecDiarioE = CType(dr("FlEFecDiario_E"), String)
                    Else
                        .FlEFecDiarioE = String.Empty
                    End If
                    If dr("FlEFecDiario_I") IsNot DBNull.Value Then
                        .FlEFecDiarioI = CType(dr("FlEFecDiario_I"), String)
                    Else
                        .FlEFecDiarioI = String.Empty
                    End If
                    If dr("FlmCaixaConferencia_U") IsNot DBNull.Value Then
                        ' The column string and the property both have a lower-case m
                        ' (FlmCaixaConferencia). VB treats FlmCaixaConferenciaU and
                        ' FlMCaixaConferenciaU as the same identifier, but the column text goes to
                        ' the reader exactly as written.
                        .FlmCaixaConferenciaU = CType(dr("FlmCaixaConferencia_U"), String)
                    Else
                        .FlmCaixaConferenciaU = String.Empty
                    End If
                    If dr("FlMCobrancas_A") IsNot DBNull.Value Then
                        .FlMCobrancasA = CType(dr("FlMCobrancas_A"), String)
                    Else
                        .FlMCobrancasA = String.Empty
                    End If
                    If dr("FlMCobrancas_C") IsNot DBNull.Value Then
                        .FlMCobrancasC = CType(dr("FlMCobrancas_C"), String)
                    Else
                        .FlMCobrancasC = String.Empty
                    End If
                    If dr("FlMCobrancas_E") IsNot DBNull.Value Then
                        .FlMCobrancasE = CType(dr("FlMCobrancas_E"), String)
                    Else
                        .FlMCobrancasE = String.Empty
                    End If
                    If dr("FlMCobrancas_I") IsNot DBNull.Value Then
                        .FlMCobrancasI = CType(dr("FlMCobrancas_I"), String)
                    Else
                        .FlMCobrancasI = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_A") IsNot DBNull.Value Then
                        ' FlMColetaDeSangria and FlMConferenciaDeColetaDeSangria, further down,
                        ' are two separate groups of four columns. A value in one group is neither
                        ' copied to nor checked against the other.
                        .FlMColetaDeSangriaA = CType(dr("FlMColetaDeSangria_A"), String)
                    Else
                        .FlMColetaDeSangriaA = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaC = CType(dr("FlMColetaDeSangria_C"), String)
                    Else
                        .FlMColetaDeSangriaC = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaE = CType(dr("FlMColetaDeSangria_E"), String)
                    Else
                        .FlMColetaDeSangriaE = String.Empty
                    End If
                    If dr("FlMColetaDeSangria_I") IsNot DBNull.Value Then
                        .FlMColetaDeSangriaI = CType(dr("FlMColetaDeSangria_I"), String)
                    Else
                        .FlMColetaDeSangriaI = String.Empty
                    End If
                    If dr("FlMConCor_A") IsNot DBNull.Value Then
                        .FlMConCorA = CType(dr("FlMConCor_A"), String)
                    Else
                        .FlMConCorA = String.Empty
                    End If
                    If dr("FlMConCor_C") IsNot DBNull.Value Then
                        .FlMConCorC = CType(dr("FlMConCor_C"), String)
                    Else
                        .FlMConCorC = String.Empty
                    End If
                    If dr("FlMConCor_E") IsNot DBNull.Value Then
                        .FlMConCorE = CType(dr("FlMConCor_E"), String)
                    Else
                        .FlMConCorE = String.Empty
                    End If
                    If dr("FlMConCor_I") IsNot DBNull.Value Then
                        .FlMConCorI = CType(dr("FlMConCor_I"), String)
                    Else
                        .FlMConCorI = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_A") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaA = CType(dr("FlMConferenciaDeColetaDeSangria_A"), String)
                    Else
                        .FlMConferenciaDeColetaDeSangriaA = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_C") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaC = CType(dr("FlMConferenciaDeColetaDeSangria_C"), String)
                    Else
                        .FlMConferenciaDeColetaDeSangriaC = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_E") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaE = CType(dr("FlMConferenciaDeColetaDeSangria_E"), String)
                    Else
                        .FlMConferenciaDeColetaDeSangriaE = String.Empty
                    End If
                    If dr("FlMConferenciaDeColetaDeSangria_I") IsNot DBNull.Value Then
                        .FlMConferenciaDeColetaDeSangriaI = CType(dr("FlMConferenciaDeColetaDeSangria_I"), String)
                    Else
                        .FlMConferenciaDeColetaDeSangriaI = String.Empty
                    End If
                    If dr("FlMConPag_A") IsNot DBNull.Value Then
                        ' FlMConPag and FlMContasAPagar, read next, are distinct column groups
                        ' with distinct properties despite their similar names. Changing one block
                        ' does not affect the other.
                        .FlMConPagA = CType(dr("FlMConPag_A"), String)
                    Else
                        .FlMConPagA = String.Empty
                    End If
                    If dr("FlMConPag_C") IsNot DBNull.Value Then
                        .FlMConPagC = CType(dr("FlMConPag_C"), String)
                    Else
                        .FlMConPagC = String.Empty
                    End If
                    If dr("FlMConPag_E") IsNot DBNull.Value Then
                        .FlMConPagE = CType(dr("FlMConPag_E"), String)
                    Else
                        .FlMConPagE = String.Empty
                    End If
                    If dr("FlMConPag_I") IsNot DBNull.Value Then
                        .FlMConPagI = CType(dr("FlMConPag_I"), String)
                    Else
                        .FlMConPagI = String.Empty
                    End If
                    If dr("FlMContasAPagar_A") IsNot DBNull.Value Then
                        .FlMContasAPagarA = CType(dr("FlMContasAPagar_A"), String)
                    Else
                        .FlMContasAPagarA = String.Empty
                    End If
                    If dr("FlMContasAPagar_C") IsNot DBNull.Value Then
                        .FlMContasAPagarC = CType(dr("FlMContasAPagar_C"), String)
                    Else
                        .FlMContasAPagarC = String.Empty
                    End If
                    If dr("FlMContasAPagar_E") IsNot DBNull.Value Then
                        .FlMContasAPagarE = CType(dr("FlMContasAPagar_E"), String)
                    Else
                        .FlMContasAPagarE = String.Empty
                    End If
                    If dr("FlMContasAPagar_I") IsNot DBNull.Value Then
                        .FlMContasAPagarI = CType(dr("FlMContasAPagar_I"), String)
                    Else
                        .FlMContasAPagarI = String.Empty
                    End If
                    If dr("FlMContasReceberLibJuros_I") IsNot DBNull.Value Then
                        ' Only the _I form is read for this column, so FlMContasReceberLibJurosI
                        ' is set while no A, C or E property is filled for it in this mapping.
                        .FlMContasReceberLibJurosI = CType(dr("FlMContasReceberLibJuros_I"), String)
                    Else
                        .FlMContasReceberLibJurosI = String.Empty
                    End If
                    If dr("FlMCupomFiscal_A") IsNot DBNull.Value Then
                        .FlMCupomFiscalA = CType(dr("FlMCupomFiscal_A"), String)
                    Else
                        .FlMCupomFiscalA = String.Empty
                    End If
                    If dr("FlMCupomFiscal_C") IsNot DBNull.Value Then
                        .FlMCupomFiscalC = CType(dr("FlMCupomFiscal_C"), String)
                    Else
                        .FlMCupomFiscalC = String.Empty
                    End If
                    If dr("FlMCupomFiscal_E") IsNot DBNull.Value Then
                        .FlMCupomFiscalE = CType(dr("FlMCupomFiscal_E"), String)
                    Else
                        .FlMCupomFiscalE = String.Empty
                    End If
                    If dr("FlMCupomFiscal_I") IsNot DBNull.Value Then
                        .FlMCupomFiscalI = CType(dr("FlMCupomFiscal_I"), String)
                    Else
                        .FlMCupomFiscalI = String.Empty
                    End If
                    If dr("FlMDespesas_A") IsNot DBNull.Value Then
                        .FlMDespesasA = CType(dr("FlMDespesas_A"), String)
                    Else
                        .FlMDespesasA = String.Empty
                    End If
                    If dr("FlMDespesas_C") IsNot DBNull.Value Then
                        .FlMDespesasC = CType(dr("FlMDespesas_C"), String)
                    Else
                        .FlMDespesasC = String.Empty
                    End If
                    If dr("FlMDespesas_E") IsNot DBNull.Value Then
                        .FlMDespesasE = CType(dr("FlMDespesas_E"), String)
                    Else
                        .FlMDespesasE = String.Empty
                    End If
                    If dr("FlMDespesas_I") IsNot DBNull.Value Then
                        .FlMDespesasI = CType(dr("FlMDespesas_I"), String)
                    Else
                        .FlMDespesasI = String.Empty
                    End If
                    If dr("FlMEmprestimo_A") IsNot DBNull.Value Then
                        .FlMEmprestimoA = CType(dr("FlMEmprestimo_A"), String)
                    Else
                        .FlMEmprestimoA = String.Empty
                    End If
                    If dr("FlMEmprestimo_C") IsNot DBNull.Value Then
                        .FlMEmprestimoC = CType(dr("FlMEmprestimo_C"), String)
                    Else
                        .FlMEmprestimoC = String.Empty
                    End If
                    If dr("FlMEmprestimo_E") IsNot DBNull.Value Then
                        .FlMEmprestimoE = CType(dr("FlMEmprestimo_E"), String)
                    Else
                        .FlMEmprestimoE = String.Empty
                    End If
                    If dr("FlMEmprestimo_I") IsNot DBNull.Value Then
                        .FlMEmprestimoI = CType(dr("FlMEmprestimo_I"), String)
                    Else
                        .FlMEmprestimoI = String.Empty
                    End If
                    If dr("FlMFecCai_A") IsNot DBNull.Value Then
                        .FlMFecCaiA = CType(dr("FlMFecCai_A"), String)
                    Else
                        .FlMFecCaiA = String.Empty
                    End If
                    If dr("FlMFecCai_C") IsNot DBNull.Value Then
                        .FlMFecCaiC = CType(dr("FlMFecCai_C"), String)
                    Else
                        .FlMFecCaiC = String.Empty
                    End If
                    If dr("FlMFecCai_E") IsNot DBNull.Value Then
                        .FlMFecCaiE = CType(dr("FlMFecCai_E"), String)
                    Else
                        .FlMFecCaiE = String.Empty
                    End If
                    If dr("FlMFecCai_I") IsNot DBNull.Value Then
                        .FlMFecCaiI = CType(dr("FlMFecCai_I"), String)
                    Else
                        .FlMFecCaiI = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_A") IsNot DBNull.Value Then
                        ' The FlMInventarioDeEstoque rights and
                        ' Ic_PermitidoVisualizarEstoqueNoInventario, read later, come from
                        ' separate columns. Loading one never sets or alters the other.
                        .FlMInventarioDeEstoqueA = CType(dr("FlMInventarioDeEstoque_A"), String)
                    Else
                        .FlMInventarioDeEstoqueA = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_C") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueC = CType(dr("FlMInventarioDeEstoque_C"), String)
                    Else
                        .FlMInventarioDeEstoqueC = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_E") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueE = CType(dr("FlMInventarioDeEstoque_E"), String)
                    Else
                        .FlMInventarioDeEstoqueE = String.Empty
                    End If
                    If dr("FlMInventarioDeEstoque_I") IsNot DBNull.Value Then
                        .FlMInventarioDeEstoqueI = CType(dr("FlMInventarioDeEstoque_I"), String)
                    Else
                        .FlMInventarioDeEstoqueI = String.Empty
                    End If
                    If dr("FlMLanBan_A") IsNot DBNull.Value Then
                        .FlMLanBanA = CType(dr("FlMLanBan_A"), String)
                    Else
                        .FlMLanBanA = String.Empty
                    End If
                    If dr("FlMLanBan_C") IsNot DBNull.Value Then
                        .FlMLanBanC = CType(dr("FlMLanBan_C"), String)
                    Else
                        .FlMLanBanC = String.Empty
                    End If
                    If dr("FlMLanBan_E") IsNot DBNull.Value Then
                        .FlMLanBanE = CType(dr("FlMLanBan_E"), String)
                    Else
                        .FlMLanBanE = String.Empty
                    End If
                    If dr("FlMLanBan_I") IsNot DBNull.Value Then
                        .FlMLanBanI = CType(dr("FlMLanBan_I"), String)
                    Else
                        .FlMLanBanI = String.Empty
                    End If
                    ' This flag has no suffix. It is read like the suffixed flags, with null
                    ' mapped to empty.
                    If dr("FlMLiberarChequeRestricao") IsNot DBNull.Value Then
                        .FlMLiberarChequeRestricao = CType(dr("FlMLiberarChequeRestricao"), String)
                    Else
                        .FlMLiberarChequeRestricao = String.Empty
                    End If
                    If dr("FlMNotaEntrada_A") IsNot DBNull.Value Then
                        ' The FlMNotaEntrada rights and FlPermitidoRelNotasDeEntrada, further
                        ' down, are separate columns and end up in separate properties. The same
                        ' holds for FlMNotaSaida and FlPermitidoRelNotasDeSaida.
                        .FlMNotaEntradaA = CType(dr("FlMNotaEntrada_A"), String)
                    Else
                        .FlMNotaEntradaA = String.Empty
                    End If
                    If dr("FlMNotaEntrada_C") IsNot DBNull.Value Then
                        .FlMNotaEntradaC = CType(dr("FlMNotaEntrada_C"), String)
                    Else
                        .FlMNotaEntradaC = String.Empty
                    End If
                    If dr("FlMNotaEntrada_E") IsNot DBNull.Value Then
                        .FlMNotaEntradaE = CType(dr("FlMNotaEntrada_E"), String)
                    Else
                        .FlMNotaEntradaE = String.Empty
                    End If
                    If dr("FlMNotaEntrada_I") IsNot DBNull.Value Then
                        .FlMNotaEntradaI = CType(dr("FlMNotaEntrada_I"), String)
                    Else
                        .FlMNotaEntradaI = String.Empty
                    End If
                    If dr("FlMNotaSaida_A") IsNot DBNull.Value Then
                        .FlMNotaSaidaA = CType(dr("FlMNotaSaida_A"), String)
                    Else
                        .FlMNotaSaidaA = String.Empty
                    End If
                    If dr("FlMNotaSaida_C") IsNot DBNull.Value Then
                        .FlMNotaSaidaC = CType(dr("FlMNotaSaida_C"), String)
                    Else
                        .FlMNotaSaidaC = String.Empty
                    End If
                    If dr("FlMNotaSaida_E") IsNot DBNull.Value Then
                        .FlMNotaSaidaE = CType(dr("FlMNotaSaida_E"), String)
                    Else
                        .FlMNotaSaidaE = String.Empty
                    End If
                    If dr("FlMNotaSaida_I") IsNot DBNull.Value Then
                        .FlMNotaSaidaI = CType(dr("FlMNotaSaida_I"), String)
                    Else
                        .FlMNotaSaidaI = String.Empty
                    End If
                    If dr("FlMOS_A") IsNot DBNull.Value Then
                        ' FlMOS_A becomes FlMOSA. Dropping the underscore joins the module name to
                        ' the suffix letter, the same rule used for the other suffixed columns in
                        ' this method.
                        .FlMOSA = CType(dr("FlMOS_A"), String)
                    Else
                        .FlMOSA = String.Empty
                    End If
                    If dr("FlMOS_C") IsNot DBNull.Value Then
                        .FlMOSC = CType(dr("FlMOS_C"), String)
                    Else
                        .FlMOSC = String.Empty
                    End If
                    If dr("FlMOS_E") IsNot DBNull.Value Then
                        .FlMOSE = CType(dr("FlMOS_E"), String)
                    Else
                        .FlMOSE = String.Empty
                    End If
                    If dr("FlMOS_I") IsNot DBNull.Value Then
                        .FlMOSI = CType(dr("FlMOS_I"), String)
                    Else
                        .FlMOSI = String.Empty
                    End If
                    If dr("FlMPagamentos_I") IsNot DBNull.Value Then
                        ' FlMPagamentos has only an _I column here. Ic_Pagamento_C and
                        ' FlPermitidoRelPagamentos are loaded later from their own columns, and
                        ' none of the three is derived from another.
                        .FlMPagamentosI = CType(dr("FlMPagamentos_I"), String)
                    Else
                        .FlMPagamentosI = String.Empty
                    End If
                    If dr("FlMPermitidoAfericoes") IsNot DBNull.Value Then
                        ' A non-null value is copied as text like the other flags. A stored "0"
                        ' and a null column therefore both end up as "0", while a stored empty
                        ' string stays empty. Only the null branch differs from its neighbours.
                        .FlMPermitidoAfericoes = CType(dr("FlMPermitidoAfericoes"), String)
                    Else
                        ' When the column is null, this property becomes the string "0", because
                        ' that is what CType of the integer 0 produces. Every other string flag
                        ' here becomes String.Empty on null, so a caller that tests this flag for
                        ' empty will not see a null-sourced value as empty.
                        .FlMPermitidoAfericoes = CType(0, String)
                    End If
                    If dr("FlMPosFin_I") IsNot DBNull.Value Then
                        .FlMPosFinI = CType(dr("FlMPosFin_I"), String)
                    Else
                        .FlMPosFinI = String.Empty
                    End If
                    If dr("FlMTraEst_A") IsNot DBNull.Value Then
                        .FlMTraEstA = CType(dr("FlMTraEst_A"), String)
                    Else
                        .FlMTraEstA = String.Empty
                    End If
                    If dr("FlMTraEst_C") IsNot DBNull.Value Then
                        .FlMTraEstC = CType(dr("FlMTraEst_C"), String)
                    Else
                        .FlMTraEstC = String.Empty
                    End If
                    If dr("FlMTraEst_E") IsNot DBNull.Value Then
                        .FlMTraEstE = CType(dr("FlMTraEst_E"), String)
                    Else
                        .FlMTraEstE = String.Empty
                    End If
                    If dr("FlMTraEst_I") IsNot DBNull.Value Then
                        .FlMTraEstI = CType(dr("FlMTraEst_I"), String)
                    Else
                        .FlMTraEstI = String.Empty
                    End If
                    ' Each report has its own permission column with no suffix split. A null
                    ' becomes empty, the same as a report with no stored permission.
                    If dr("FlPermitidoRelAbastecimentos") IsNot DBNull.Value Then
                        ' From here to FlPermitidoRelVendas, each report column is copied the same
                        ' way. Adding a report column means adding a block here and making sure
                        ' the data layer's result set returns that column, or every load fails at
                        ' the new lookup.
                        .FlPermitidoRelAbastecimentos = CType(dr("FlPermitidoRelAbastecimentos"), String)
                    Else
                        .FlPermitidoRelAbastecimentos = String.Empty
                    End If
                    If dr("FlPermitidoRelAfericoes") IsNot DBNull.Value Then
                        ' FlPermitidoRelAfericoes maps null to String.Empty, while
                        ' FlMPermitidoAfericoes above maps null to "0". The two similarly named
                        ' flags therefore report an unset column with different values.
                        .FlPermitidoRelAfericoes = CType(dr("FlPermitidoRelAfericoes"), String)
                    Else
                        .FlPermitidoRelAfericoes = String.Empty
                    End If
                    If dr("FlPermitidoRelCaixaGeral") IsNot DBNull.Value Then
                        .FlPermitidoRelCaixaGeral = CType(dr("FlPermitidoRelCaixaGeral"), String)
                    Else
                        .FlPermitidoRelCaixaGeral = String.Empty
                    End If
                    If dr("FlPermitidoRelCaixasVendasRecebimentos") IsNot DBNull.Value Then
                        .FlPermitidoRelCaixasVendasRecebimentos = CType(dr("FlPermitidoRelCaixasVendasRecebimentos"), String)
                    Else
                        .FlPermitidoRelCaixasVendasRecebimentos = String.Empty
                    End If
                    If dr("FlPermitidoRelCapitalDeGiro") IsNot DBNull.Value Then
                        .FlPermitidoRelCapitalDeGiro = CType(dr("FlPermitidoRelCapitalDeGiro"), String)
                    Else
                        .FlPermitidoRelCapitalDeGiro = String.Empty
                    End If
                    If dr("FlPermitidoRelCheques") IsNot DBNull.Value Then
                        .FlPermitidoRelCheques = CType(dr("FlPermitidoRelCheques"), String)
                    Else
                        .FlPermitidoRelCheques = String.Empty
                    End If
                    If dr("FlPermitidoRelClientes") IsNot DBNull.Value Then
                        .FlPermitidoRelClientes = CType(dr("FlPermitidoRelClientes"), String)
                    Else
                        .FlPermitidoRelClientes = String.Empty
                    End If
                    If dr("FlPermitidoRelCompras") IsNot DBNull.Value Then
                        .FlPermitidoRelCompras = CType(dr("FlPermitidoRelCompras"), String)
                    Else
                        .FlPermitidoRelCompras = String.Empty
                    End If
                    If dr("FlPermitidoRelConciliacaoDosTanques") IsNot DBNull.Value Then
                        .FlPermitidoRelConciliacaoDosTanques = CType(dr("FlPermitidoRelConciliacaoDosTanques"), String)
                    Else
                        .FlPermitidoRelConciliacaoDosTanques = String.Empty
                    End If
                    If dr("FlPermitidoRelContasAPagar") IsNot DBNull.Value Then
                        .FlPermitidoRelContasAPagar = CType(dr("FlPermitidoRelContasAPagar"), String)
                    Else
                        .FlPermitidoRelContasAPagar = String.Empty
                    End If
                    If dr("FlPermitidoRelContasAReceber") IsNot DBNull.Value Then
                        .FlPermitidoRelContasAReceber = CType(dr("FlPermitidoRelContasAReceber"), String)
                    Else
                        .FlPermitidoRelContasAReceber = String.Empty
                    End If
                    If dr("FlPermitidoRelControleDeentradas") IsNot DBNull.Value Then
                        ' The column name spells Deentradas with a lower-case e, and the property
                        ' matches it. Because VB ignores case, FlPermitidoRelControleDeEntradas in
                        ' calling code refers to the same property.
                        .FlPermitidoRelControleDeentradas = CType(dr("FlPermitidoRelControleDeentradas"), String)
                    Else
                        .FlPermitidoRelControleDeentradas = String.Empty
                    End If
                    If dr("FlPermitidoRelCuponsFiscais") IsNot DBNull.Value Then
                        .FlPermitidoRelCuponsFiscais = CType(dr("FlPermitidoRelCuponsFiscais"), String)
                    Else
                        .FlPermitidoRelCuponsFiscais = String.Empty
                    End If
                    If dr("FlPermitidoRelDespesas") IsNot DBNull.Value Then
                        .FlPermitidoRelDespesas = CType(dr("FlPermitidoRelDespesas"), String)
                    Else
                        .FlPermitidoRelDespesas = String.Empty
                    End If
                    If dr("FlPermitidoRelEstoque") IsNot DBNull.Value Then
                        .FlPermitidoRelEstoque = CType(dr("FlPermitidoRelEstoque"), String)
                    Else
                        .FlPermitidoRelEstoque = String.Empty
                    End If
                    If dr("FlPermitidoRelEstoqueDeCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelEstoqueDeCombustiveis = CType(dr("FlPermitidoRelEstoqueDeCombustiveis"), String)
                    Else
                        .FlPermitidoRelEstoqueDeCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelFaturamento") IsNot DBNull.Value Then
                        .FlPermitidoRelFaturamento = CType(dr("FlPermitidoRelFaturamento"), String)
                    Else
                        .FlPermitidoRelFaturamento = String.Empty
                    End If
                    If dr("FlPermitidoRelHistoricoPrecosCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelHistoricoPrecosCombustiveis = CType(dr("FlPermitidoRelHistoricoPrecosCombustiveis"), String)
                    Else
                        .FlPermitidoRelHistoricoPrecosCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelInadimplencia") IsNot DBNull.Value Then
                        .FlPermitidoRelInadimplencia = CType(dr("FlPermitidoRelInadimplencia"), String)
                    Else
                        .FlPermitidoRelInadimplencia = String.Empty
                    End If
                    If dr("FlPermitidoRelLMC") IsNot DBNull.Value Then
                        .FlPermitidoRelLMC = CType(dr("FlPermitidoRelLMC"), String)
                    Else
                        .FlPermitidoRelLMC = String.Empty
                    End If
                    If dr("FlPermitidoRelMovimentoDeCombustiveis") IsNot DBNull.Value Then
                        .FlPermitidoRelMovimentoDeCombustiveis = CType(dr("FlPermitidoRelMovimentoDeCombustiveis"), String)
                    Else
                        .FlPermitidoRelMovimentoDeCombustiveis = String.Empty
                    End If
                    If dr("FlPermitidoRelNotasDeEntrada") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeEntrada = CType(dr("FlPermitidoRelNotasDeEntrada"), String)
                    Else
                        .FlPermitidoRelNotasDeEntrada = String.Empty
                    End If
                    If dr("FlPermitidoRelNotasDeSaida") IsNot DBNull.Value Then
                        .FlPermitidoRelNotasDeSaida = CType(dr("FlPermitidoRelNotasDeSaida"), String)
                    Else
                        .FlPermitidoRelNotasDeSaida = String.Empty
                    End If
                    If dr("FlPermitidoRelPagamentos") IsNot DBNull.Value Then
                        .FlPermitidoRelPagamentos = CType(dr("FlPermitidoRelPagamentos"), String)
                    Else
                        .FlPermitidoRelPagamentos = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecoNegociado") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoNegociado = CType(dr("FlPermitidoRelPrecoNegociado"), String)
                    Else
                        .FlPermitidoRelPrecoNegociado = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecos") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecos = CType(dr("FlPermitidoRelPrecos"), String)
                    Else
                        .FlPermitidoRelPrecos = String.Empty
                    End If
                    If dr("FlPermitidoRelPrecoVendaMargem") IsNot DBNull.Value Then
                        .FlPermitidoRelPrecoVendaMargem = CType(dr("FlPermitidoRelPrecoVendaMargem"), String)
                    Else
                        .FlPermitidoRelPrecoVendaMargem = String.Empty
                    End If
                    If dr("FlPermitidoRelRecebimentoVendas") IsNot DBNull.Value Then
                        .FlPermitidoRelRecebimentoVendas = CType(dr("FlPermitidoRelRecebimentoVendas"), String)
                    Else
                        .FlPermitidoRelRecebimentoVendas = String.Empty
                    End If
                    If dr("FlPermitidoRelSugestaoDeCompra") IsNot DBNull.Value Then
                        .FlPermitidoRelSugestaoDeCompra = CType(dr("FlPermitidoRelSugestaoDeCompra"), String)
                    Else
                        .FlPermitidoRelSugestaoDeCompra = String.Empty
                    End If
                    If dr("FlPermitidoRelVeiculos") IsNot DBNull.Value Then
                        .FlPermitidoRelVeiculos = CType(dr("FlPermitidoRelVeiculos"), String)
                    Else
                        .FlPermitidoRelVeiculos = String.Empty
                    End If
                    If dr("FlPermitidoRelVendas") IsNot DBNull.Value Then
                        .FlPermitidoRelVendas = CType(dr("FlPermitidoRelVendas"), String)
                    Else
                        ' This is the last of the FlPermitidoRel report columns. FlRBalancete_I,
                        ' read next, is outside that group and carries an _I suffix.
                        .FlPermitidoRelVendas = String.Empty
                    End If
                    If dr("FlRBalancete_I") IsNot DBNull.Value Then
                        .FlRBalanceteI = CType(dr("FlRBalancete_I"), String)
                    Else
                        .FlRBalanceteI = String.Empty
                    End If
                    ' Caixa Geral and Carta Frete rights use separate named columns (Incluir,
                    ' Alterar, Consultar, Excluir) rather than the _A/_C/_E/_I suffixes, and each
                    ' is read independently.
                    If dr("Ic_AlterarCaixaGeral") IsNot DBNull.Value Then
                        ' The blocks from here follow the action name rather than the feature. The
                        ' Alterar blocks come first for both Caixa Geral and Carta Frete, then the
                        ' Consultar blocks, and so on. The rights of one feature are therefore
                        ' spread across the next several blocks.
                        .IcAlterarCaixaGeral = CType(dr("Ic_AlterarCaixaGeral"), String)
                    Else
                        .IcAlterarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_AlterarCartaFrete") IsNot DBNull.Value Then
                        .IcAlterarCartaFrete = CType(dr("Ic_AlterarCartaFrete"), String)
                    Else
                        .IcAlterarCartaFrete = String.Empty
                    End If
                    If dr("Ic_ConsultarCaixaGeral") IsNot DBNull.Value Then
                        .IcConsultarCaixaGeral = CType(dr("Ic_ConsultarCaixaGeral"), String)
                    Else
                        .IcConsultarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_ConsultarCartaFrete") IsNot DBNull.Value Then
                        .IcConsultarCartaFrete = CType(dr("Ic_ConsultarCartaFrete"), String)
                    Else
                        .IcConsultarCartaFrete = String.Empty
                    End If
                    If dr("Ic_DefinirLimiteCredito") IsNot DBNull.Value Then
                        ' Ic_DefinirLimiteCredito sits between the Caixa Geral and Carta Frete
                        ' blocks but belongs to neither. It is a single column copied as text,
                        ' with null mapped to empty.
                        .IcDefinirLimiteCredito = CType(dr("Ic_DefinirLimiteCredito"), String)
                    Else
                        .IcDefinirLimiteCredito = String.Empty
                    End If
                    If dr("Ic_ExcluirCaixaGeral") IsNot DBNull.Value Then
                        .IcExcluirCaixaGeral = CType(dr("Ic_ExcluirCaixaGeral"), String)
                    Else
                        .IcExcluirCaixaGeral = String.Empty
                    End If
                    If dr("Ic_ExcluirCartaFrete") IsNot DBNull.Value Then
                        .IcExcluirCartaFrete = CType(dr("Ic_ExcluirCartaFrete"), String)
                    Else
                        .IcExcluirCartaFrete = String.Empty
                    End If
                    If dr("Ic_IncluirCaixaGeral") IsNot DBNull.Value Then
                        .IcIncluirCaixaGeral = CType(dr("Ic_IncluirCaixaGeral"), String)
                    Else
                        .IcIncluirCaixaGeral = String.Empty
                    End If
                    If dr("Ic_IncluirCartaFrete") IsNot DBNull.Value Then
                        .IcIncluirCartaFrete = CType(dr("Ic_IncluirCartaFrete"), String)
                    Else
                        .IcIncluirCartaFrete = String.Empty
                    End If
                    If dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom") IsNot DBNull.Value Then
                        ' This column and Ic_Sincronizado are cast to Boolean, while the other Ic_
                        ' columns are cast to String. A stored value that VB cannot convert to
                        ' Boolean throws InvalidCastException, and that exception aborts the whole
                        ' load. Null becomes False.
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = CType(dr("Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom"), Boolean)
                    Else
                        ' Worked cases for the Boolean conversion above: a bit column arrives as
                        ' True or False and is kept as is, an integer 1 becomes True, an integer 0
                        ' becomes False, and the text "True" converts to True.
                        .IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
                    End If
                    If dr("Ic_PermitidoConciliarBanco") IsNot DBNull.Value Then
                        ' IcPermitidoConciliarBanco and IcPermitidoDesconciliarBanco, read a few
                        ' blocks later, are independent columns. The object can carry a value for
                        ' one and an empty string for the other, because this method does not
                        ' require the two to agree.
                        .IcPermitidoConciliarBanco = CType(dr("Ic_PermitidoConciliarBanco"), String)
                    Else
                        .IcPermitidoConciliarBanco = String.Empty
                    End If
                    If dr("Ic_PermitidoConciliarCaixaGeral") IsNot DBNull.Value Then
                        .IcPermitidoConciliarCaixaGeral = CType(dr("Ic_PermitidoConciliarCaixaGeral"), String)
                    Else
                        .IcPermitidoConciliarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_PermitidoCorrigirValorDasSangrias") IsNot DBNull.Value Then
                        .IcPermitidoCorrigirValorDasSangrias = CType(dr("Ic_PermitidoCorrigirValorDasSangrias"), String)
                    Else
                        .IcPermitidoCorrigirValorDasSangrias = String.Empty
                    End If
                    If dr("Ic_PermitidoDesconciliarBanco") IsNot DBNull.Value Then
                        .IcPermitidoDesconciliarBanco = CType(dr("Ic_PermitidoDesconciliarBanco"), String)
                    Else
                        .IcPermitidoDesconciliarBanco = String.Empty
                    End If
                    If dr("Ic_PermitidoDesconciliarCaixaGeral") IsNot DBNull.Value Then
                        ' The Caixa Geral reconcile and unreconcile flags work like the bank pair:
                        ' two columns, two properties and no cross-check, so each ends up with its
                        ' own stored text or an empty string.
                        .IcPermitidoDesconciliarCaixaGeral = CType(dr("Ic_PermitidoDesconciliarCaixaGeral"), String)
                    Else
                        .IcPermitidoDesconciliarCaixaGeral = String.Empty
                    End If
                    If dr("Ic_PermitidoVisualizarEstoqueNoInventario") IsNot DBNull.Value Then
                        .IcPermitidoVisualizarEstoqueNoInventario = CType(dr("Ic_PermitidoVisualizarEstoqueNoInventario"), String)
                    Else
                        .IcPermitidoVisualizarEstoqueNoInventario = String.Empty
                    End If
                    If dr("Ic_PermitirConciliarTanques") IsNot DBNull.Value Then
                        ' Ic_PermitirConciliarTanques and FlPermitidoRelConciliacaoDosTanques are
                        ' loaded from different columns into different properties. Neither is set
                        ' from the other.
                        .IcPermitirConciliarTanques = CType(dr("Ic_PermitirConciliarTanques"), String)
                    Else
                        .IcPermitirConciliarTanques = String.Empty
                    End If
                    If dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos") IsNot DBNull.Value Then
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = CType(dr("Ic_PermitirLancarOutrosDebitosEOutrosCreditos"), String)
                    Else
                        .IcPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
                    End If
                    If dr("Ic_PermitirTransferirEmbalagem") IsNot DBNull.Value Then
                        .IcPermitirTransferirEmbalagem = CType(dr("Ic_PermitirTransferirEmbalagem"), String)
                    Else
                        .IcPermitirTransferirEmbalagem = String.Empty
                    End If
                    If dr("Ic_PermitirVerAbastecimentoOutrosNoPDV") IsNot DBNull.Value Then
                        .IcPermitirVerAbastecimentoOutrosNoPDV = CType(dr("Ic_PermitirVerAbastecimentoOutrosNoPDV"), String)
                    Else
                        ' As with FlMPermitidoAfericoes, a null here becomes the string "0" rather
                        ' than String.Empty. Callers must treat "0" as the unset value for this
                        ' flag only.
                        .IcPermitirVerAbastecimentoOutrosNoPDV = CType(0, String)
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' The sync marker is read as Boolean, with null becoming False. Any other
                        ' value must be convertible by CType or the load fails.
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        ' A null column and a stored false both give False. IcSincronizado = False
                        ' therefore does not show whether the column was ever set.
                        .IcSincronizado = False
                    End If
                    ' The name comes from the row, not from the NmUsuario argument, so calling
                    ' with the default empty name still fills this property when the column has a
                    ' value.
                    If dr("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr("Nm_Usuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If
                    If dr("No_NivelAcessoUsuario") IsNot DBNull.Value Then
                        ' A null access level becomes 0, the same as a stored 0, so callers cannot
                        ' tell the two apart.
                        .NoNivelAcessoUsuario = CType(dr("No_NivelAcessoUsuario"), Int32)
                    Else
                        .NoNivelAcessoUsuario = 0
                    End If
                    If dr("Tx_MaximoDescontoCF") IsNot DBNull.Value Then
                        ' The discount limits are Decimal. A null becomes 0, so an unset limit and
                        ' a stored zero limit look the same to callers; the same applies to the
                        ' per-item limit below.
                        .TxMaximoDescontoCF = CType(dr("Tx_MaximoDescontoCF"), Decimal)
                    Else
                        ' The integer literal 0 is widened to Decimal, so an unset limit becomes
                        ' exactly zero. A money or numeric column arrives as Decimal and is kept
                        ' exactly, while a float column arrives as Double and is converted, so
                        ' 12.5 becomes 12.5.
                        .TxMaximoDescontoCF = 0
                    End If
                    If dr("Tx_MaximoDescontoItemCF") IsNot DBNull.Value Then
                        ' The per-item limit is read independently of TxMaximoDescontoCF above.
                        ' Nothing here checks that one is lower than or equal to the other, so
                        ' both reach the object as stored.
                        .TxMaximoDescontoItemCF = CType(dr("Tx_MaximoDescontoItemCF"), Decimal)
                    Else
                        .TxMaximoDescontoItemCF = 0
                    End If
                    ' The employee name is read from the same row as the user fields, so the
                    ' result set must carry it. A null becomes empty even when Cd_Funcionario has
                    ' a value.
                    If dr("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = CType(dr("Nm_Funcionario"), String)
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv") IsNot DBNull.Value Then
                        ' This flag is read after the employee name rather than next to the other
                        ' Ic_Permitido columns. Its position makes no difference to the result.
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = CType(dr("Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv"), String)
                    Else
                        .IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
                    End If
                    If dr("FlMEntregador_C") IsNot DBNull.Value Then
                        .FlMEntregadorC = CType(dr("FlMEntregador_C"), String)
                    Else
                        .FlMEntregadorC = String.Empty
                    End If
                    If dr("FlMEntregador_E") IsNot DBNull.Value Then
                        .FlMEntregadorE = CType(dr("FlMEntregador_E"), String)
                    Else
                        .FlMEntregadorE = String.Empty
                    End If
                    If dr("FlMEntregador_I") IsNot DBNull.Value Then
                        .FlMEntregadorI = CType(dr("FlMEntregador_I"), String)
                    Else
                        .FlMEntregadorI = String.Empty
                    End If
                    If dr("FlMEntregador_A") IsNot DBNull.Value Then
                        .FlMEntregadorA = CType(dr("FlMEntregador_A"), String)
                    Else
                        .FlMEntregadorA = String.Empty
                    End If
                    '///cliente fidelidade
                    If dr("Ic_AndamentoPedido") IsNot DBNull.Value Then
                        ' The loyalty-program permissions that follow are kept as raw strings too,
                        ' with null mapped to empty. Some of them (Ic_AndamentoPedido,
                        ' Ic_ParametroFidelidade) are single flags without the suffix split.
                        .IcAndamentoPedido = CType(dr("Ic_AndamentoPedido"), String)
                    Else
                        .IcAndamentoPedido = String.Empty
                    End If
                    If dr("Ic_ParametroFidelidade") IsNot DBNull.Value Then
                        .IcParametroFidelidade = CType(dr("Ic_ParametroFidelidade"), String)
                    Else
                        .IcParametroFidelidade = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_I") IsNot DBNull.Value Then
                        ' The loyalty groups below are read in I, A, C, E order, which changes
                        ' nothing in the result. Each of the four properties in a group gets its
                        ' own column's text or an empty string.
                        .IcRegraPontuacaoI = CType(dr("Ic_RegraPontuacao_I"), String)
                    Else
                        .IcRegraPontuacaoI = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_A") IsNot DBNull.Value Then
                        .IcRegraPontuacaoA = CType(dr("Ic_RegraPontuacao_A"), String)
                    Else
                        .IcRegraPontuacaoA = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_C") IsNot DBNull.Value Then
                        .IcRegraPontuacaoC = CType(dr("Ic_RegraPontuacao_C"), String)
                    Else
                        .IcRegraPontuacaoC = String.Empty
                    End If
                    If dr("Ic_RegraPontuacao_E") IsNot DBNull.Value Then
                        .IcRegraPontuacaoE = CType(dr("Ic_RegraPontuacao_E"), String)
                    Else
                        .IcRegraPontuacaoE = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_I") IsNot DBNull.Value Then
                        .IcClienteFidelidadeI = CType(dr("Ic_ClienteFidelidade_I"), String)
                    Else
                        .IcClienteFidelidadeI = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_A") IsNot DBNull.Value Then
                        .IcClienteFidelidadeA = CType(dr("Ic_ClienteFidelidade_A"), String)
                    Else
                        .IcClienteFidelidadeA = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_C") IsNot DBNull.Value Then
                        .IcClienteFidelidadeC = CType(dr("Ic_ClienteFidelidade_C"), String)
                    Else
                        .IcClienteFidelidadeC = String.Empty
                    End If
                    If dr("Ic_ClienteFidelidade_E") IsNot DBNull.Value Then
                        .IcClienteFidelidadeE = CType(dr("Ic_ClienteFidelidade_E"), String)
                    Else
                        .IcClienteFidelidadeE = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_I") IsNot DBNull.Value Then
                        ' Ic_EtiquetaRFID_I fills IcEtiquetaRFIDI under the same
                        ' drop-the-underscore rule, so the property name ends in RFID followed by
                        ' the suffix letter.
                        .IcEtiquetaRFIDI = CType(dr("Ic_EtiquetaRFID_I"), String)
                    Else
                        .IcEtiquetaRFIDI = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_A") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDA = CType(dr("Ic_EtiquetaRFID_A"), String)
                    Else
                        .IcEtiquetaRFIDA = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_C") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDC = CType(dr("Ic_EtiquetaRFID_C"), String)
                    Else
                        .IcEtiquetaRFIDC = String.Empty
                    End If
                    If dr("Ic_EtiquetaRFID_E") IsNot DBNull.Value Then
                        .IcEtiquetaRFIDE = CType(dr("Ic_EtiquetaRFID_E"), String)
                    Else
                        .IcEtiquetaRFIDE = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_I") IsNot DBNull.Value Then
                        .IcPontosFidelidadeI = CType(dr("Ic_PontosFidelidade_I"), String)
                    Else
                        .IcPontosFidelidadeI = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_A") IsNot DBNull.Value Then
                        .IcPontosFidelidadeA = CType(dr("Ic_PontosFidelidade_A"), String)
                    Else
                        .IcPontosFidelidadeA = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_C") IsNot DBNull.Value Then
                        .IcPontosFidelidadeC = CType(dr("Ic_PontosFidelidade_C"), String)
                    Else
                        .IcPontosFidelidadeC = String.Empty
                    End If
                    If dr("Ic_PontosFidelidade_E") IsNot DBNull.Value Then
                        .IcPontosFidelidadeE = CType(dr("Ic_PontosFidelidade_E"), String)
                    Else
                        .IcPontosFidelidadeE = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_I") IsNot DBNull.Value Then
                        ' The Ic_ResgateFidelidade columns are separate from the Ic_ResgateCheque
                        ' columns loaded further down, and the two groups fill different
                        ' properties.
                        .IcResgateFidelidadeI = CType(dr("Ic_ResgateFidelidade_I"), String)
                    Else
                        .IcResgateFidelidadeI = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_A") IsNot DBNull.Value Then
                        .IcResgateFidelidadeA = CType(dr("Ic_ResgateFidelidade_A"), String)
                    Else
                        .IcResgateFidelidadeA = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_C") IsNot DBNull.Value Then
                        .IcResgateFidelidadeC = CType(dr("Ic_ResgateFidelidade_C"), String)
                    Else
                        .IcResgateFidelidadeC = String.Empty
                    End If
                    If dr("Ic_ResgateFidelidade_E") IsNot DBNull.Value Then
                        .IcResgateFidelidadeE = CType(dr("Ic_ResgateFidelidade_E"), String)
                    Else
                        .IcResgateFidelidadeE = String.Empty
                    End If
                    If dr("Ic_Brinde_I") IsNot DBNull.Value Then
                        .IcBrindeI = CType(dr("Ic_Brinde_I"), String)
                    Else
                        .IcBrindeI = String.Empty
                    End If
                    If dr("Ic_Brinde_A") IsNot DBNull.Value Then
                        .IcBrindeA = CType(dr("Ic_Brinde_A"), String)
                    Else
                        .IcBrindeA = String.Empty
                    End If
                    If dr("Ic_Brinde_C") IsNot DBNull.Value Then
                        .IcBrindeC = CType(dr("Ic_Brinde_C"), String)
                    Else
                        .IcBrindeC = String.Empty
                    End If
                    If dr("Ic_Brinde_E") IsNot DBNull.Value Then
                        .IcBrindeE = CType(dr("Ic_Brinde_E"), String)
                    Else
                        .IcBrindeE = String.Empty
                    End If
                    ' This setting is read like the flag columns: the stored text as it is, or
                    ' empty when null.
                    If dr("Ds_VariavelDeAmbiente") IsNot DBNull.Value Then
                        ' The stored text is only assigned to DsVariavelDeAmbiente. This method
                        ' does not read, set or expand any process environment variable with it.
                        .DsVariavelDeAmbiente = CType(dr("Ds_VariavelDeAmbiente"), String)
                    Else
                        .DsVariavelDeAmbiente = String.Empty
                    End If
                    If dr("Ic_Abastecimento_C") IsNot DBNull.Value Then
                        ' Ic_Abastecimento has only a _C column in the row, so IcAbastecimentoC is
                        ' the only property filled for it. Ic_Estoque_C, Ic_Haver_C and
                        ' Ic_Resultado_C follow the same single-column pattern later on.
                        .IcAbastecimentoC = CType(dr("Ic_Abastecimento_C"), String)
                    Else
                        .IcAbastecimentoC = String.Empty
                    End If
                    If dr("Ic_Adquirente_A") IsNot DBNull.Value Then
                        .IcAdquirenteA = CType(dr("Ic_Adquirente_A"), String)
                    Else
                        .IcAdquirenteA = String.Empty
                    End If
                    If dr("Ic_Adquirente_C") IsNot DBNull.Value Then
                        .IcAdquirenteC = CType(dr("Ic_Adquirente_C"), String)
                    Else
                        .IcAdquirenteC = String.Empty
                    End If
                    If dr("Ic_Adquirente_E") IsNot DBNull.Value Then
                        .IcAdquirenteE = CType(dr("Ic_Adquirente_E"), String)
                    Else
                        .IcAdquirenteE = String.Empty
                    End If
                    If dr("Ic_Adquirente_I") IsNot DBNull.Value Then
                        .IcAdquirenteI = CType(dr("Ic_Adquirente_I"), String)
                    Else
                        .IcAdquirenteI = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_A") IsNot DBNull.Value Then
                        .IcChequeTrocoA = CType(dr("Ic_ChequeTroco_A"), String)
                    Else
                        .IcChequeTrocoA = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_C") IsNot DBNull.Value Then
                        .IcChequeTrocoC = CType(dr("Ic_ChequeTroco_C"), String)
                    Else
                        .IcChequeTrocoC = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_E") IsNot DBNull.Value Then
                        .IcChequeTrocoE = CType(dr("Ic_ChequeTroco_E"), String)
                    Else
                        .IcChequeTrocoE = String.Empty
                    End If
                    If dr("Ic_ChequeTroco_I") IsNot DBNull.Value Then
                        .IcChequeTrocoI = CType(dr("Ic_ChequeTroco_I"), String)
                    Else
                        .IcChequeTrocoI = String.Empty
                    End If
                    If dr("Ic_ConciliacaoCartao_A") IsNot DBNull.Value Then
                        .IcConciliacaoCartaoA = CType(dr("Ic_ConciliacaoCartao_A"), String)
                    Else
                        .IcConciliacaoCartaoA = String.Empty
                    End If
                    If dr("Ic_ConciliacaoCartao_C") IsNot DBNull.Value Then
                        .IcConciliacaoCartaoC = CType(dr("Ic_ConciliacaoCartao_C"), String)
                    Else
                        .IcConciliacaoCartaoC = String.Empty
                    End If
                    If dr("Ic_Ctrc_A") IsNot DBNull.Value Then
                        .IcCtrcA = CType(dr("Ic_Ctrc_A"), String)
                    Else
                        .IcCtrcA = String.Empty
                    End If
                    If dr("Ic_Ctrc_C") IsNot DBNull.Value Then
                        .IcCtrcC = CType(dr("Ic_Ctrc_C"), String)
                    Else
                        .IcCtrcC = String.Empty
                    End If
                    If dr("Ic_Ctrc_E") IsNot DBNull.Value Then
                        .IcCtrcE = CType(dr("Ic_Ctrc_E"), String)
                    Else
                        .IcCtrcE = String.Empty
                    End If
                    If dr("Ic_Ctrc_I") IsNot DBNull.Value Then
                        .IcCtrcI = CType(dr("Ic_Ctrc_I"), String)
                    Else
                        .IcCtrcI = String.Empty
                    End If
                    If dr("Ic_Deposito_A") IsNot DBNull.Value Then
                        .IcDepositoA = CType(dr("Ic_Deposito_A"), String)
                    Else
                        .IcDepositoA = String.Empty
                    End If
                    If dr("Ic_Deposito_C") IsNot DBNull.Value Then
                        .IcDepositoC = CType(dr("Ic_Deposito_C"), String)
                    Else
                        .IcDepositoC = String.Empty
                    End If
                    If dr("Ic_Deposito_E") IsNot DBNull.Value Then
                        .IcDepositoE = CType(dr("Ic_Deposito_E"), String)
                    Else
                        .IcDepositoE = String.Empty
                    End If
                    If dr("Ic_Deposito_I") IsNot DBNull.Value Then
                        .IcDepositoI = CType(dr("Ic_Deposito_I"), String)
                    Else
                        .IcDepositoI = String.Empty
                    End If
                    If dr("Ic_Estoque_C") IsNot DBNull.Value Then
                        .IcEstoqueC = CType(dr("Ic_Estoque_C"), String)
                    Else
                        .IcEstoqueC = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_A") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoA = CType(dr("Ic_EventoFolhaPagamento_A"), String)
                    Else
                        .IcEventoFolhaPagamentoA = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_C") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoC = CType(dr("Ic_EventoFolhaPagamento_C"), String)
                    Else
                        .IcEventoFolhaPagamentoC = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_E") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoE = CType(dr("Ic_EventoFolhaPagamento_E"), String)
                    Else
                        .IcEventoFolhaPagamentoE = String.Empty
                    End If
                    If dr("Ic_EventoFolhaPagamento_I") IsNot DBNull.Value Then
                        .IcEventoFolhaPagamentoI = CType(dr("Ic_EventoFolhaPagamento_I"), String)
                    Else
                        .IcEventoFolhaPagamentoI = String.Empty
                    End If
                    If dr("Ic_ExportacaoArquivoFiscal") IsNot DBNull.Value Then
                        ' Ic_ExportacaoArquivoFiscal is a single column with no suffix, copied as
                        ' text like the other unsuffixed Ic_ flags.
                        .IcExportacaoArquivoFiscal = CType(dr("Ic_ExportacaoArquivoFiscal"), String)
                    Else
                        .IcExportacaoArquivoFiscal = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_A") IsNot DBNull.Value Then
                        .IcFolhaPagamentoA = CType(dr("Ic_FolhaPagamento_A"), String)
                    Else
                        .IcFolhaPagamentoA = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_C") IsNot DBNull.Value Then
                        .IcFolhaPagamentoC = CType(dr("Ic_FolhaPagamento_C"), String)
                    Else
                        .IcFolhaPagamentoC = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_E") IsNot DBNull.Value Then
                        .IcFolhaPagamentoE = CType(dr("Ic_FolhaPagamento_E"), String)
                    Else
                        .IcFolhaPagamentoE = String.Empty
                    End If
                    If dr("Ic_FolhaPagamento_I") IsNot DBNull.Value Then
                        .IcFolhaPagamentoI = CType(dr("Ic_FolhaPagamento_I"), String)
                    Else
                        .IcFolhaPagamentoI = String.Empty
                    End If
                    If dr("Ic_GradeComissao_A") IsNot DBNull.Value Then
                        .IcGradeComissaoA = CType(dr("Ic_GradeComissao_A"), String)
                    Else
                        .IcGradeComissaoA = String.Empty
                    End If
                    If dr("Ic_GradeComissao_C") IsNot DBNull.Value Then
                        .IcGradeComissaoC = CType(dr("Ic_GradeComissao_C"), String)
                    Else
                        .IcGradeComissaoC = String.Empty
                    End If
                    If dr("Ic_Haver_C") IsNot DBNull.Value Then
                        .IcHaverC = CType(dr("Ic_Haver_C"), String)
                    Else
                        .IcHaverC = String.Empty
                    End If
                    If dr("Ic_Inadimplencia_C") IsNot DBNull.Value Then
                        ' Ic_Inadimplencia_C and FlPermitidoRelInadimplencia are different
                        ' columns. Loading one does not fill the other, so a check on one says
                        ' nothing about the other.
                        .IcInadimplenciaC = CType(dr("Ic_Inadimplencia_C"), String)
                    Else
                        .IcInadimplenciaC = String.Empty
                    End If
                    If dr("Ic_InformacoesGerenciaisEResultado") IsNot DBNull.Value Then
                        .IcInformacoesGerenciaisEResultado = CType(dr("Ic_InformacoesGerenciaisEResultado"), String)
                    Else
                        .IcInformacoesGerenciaisEResultado = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_A") IsNot DBNull.Value Then
                        ' Ic_LancamentoPontoProgramaFidelidade is a group of four separate from
                        ' Ic_PontosFidelidade above. Both sets are kept side by side on the
                        ' object, each with its own columns.
                        .IcLancamentoPontoProgramaFidelidadeA = CType(dr("Ic_LancamentoPontoProgramaFidelidade_A"), String)
                    Else
                        .IcLancamentoPontoProgramaFidelidadeA = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_C") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeC = CType(dr("Ic_LancamentoPontoProgramaFidelidade_C"), String)
                    Else
                        .IcLancamentoPontoProgramaFidelidadeC = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_E") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeE = CType(dr("Ic_LancamentoPontoProgramaFidelidade_E"), String)
                    Else
                        .IcLancamentoPontoProgramaFidelidadeE = String.Empty
                    End If
                    If dr("Ic_LancamentoPontoProgramaFidelidade_I") IsNot DBNull.Value Then
                        .IcLancamentoPontoProgramaFidelidadeI = CType(dr("Ic_LancamentoPontoProgramaFidelidade_I"), String)
                    Else
                        .IcLancamentoPontoProgramaFidelidadeI = String.Empty
                    End If
                    If dr("Ic_MovimentoCombustivel_C") IsNot DBNull.Value Then
                        .IcMovimentoCombustivelC = CType(dr("Ic_MovimentoCombustivel_C"), String)
                    Else
                        .IcMovimentoCombustivelC = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_A") IsNot DBNull.Value Then
                        ' The Ic_NegociacaoPreco rights and the FlPermitidoRelPrecoNegociado
                        ' report flag are separate columns and separate properties. Neither is
                        ' derived from the other here.
                        .IcNegociacaoPrecoA = CType(dr("Ic_NegociacaoPreco_A"), String)
                    Else
                        .IcNegociacaoPrecoA = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_C") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoC = CType(dr("Ic_NegociacaoPreco_C"), String)
                    Else
                        .IcNegociacaoPrecoC = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_E") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoE = CType(dr("Ic_NegociacaoPreco_E"), String)
                    Else
                        .IcNegociacaoPrecoE = String.Empty
                    End If
                    If dr("Ic_NegociacaoPreco_I") IsNot DBNull.Value Then
                        .IcNegociacaoPrecoI = CType(dr("Ic_NegociacaoPreco_I"), String)
                    Else
                        .IcNegociacaoPrecoI = String.Empty
                    End If
                    If dr("Ic_Pagamento_C") IsNot DBNull.Value Then
                        ' Ic_Pagamento_C, Ic_Preco_C and Ic_Recebimento_C each exist only in the
                        ' _C form and are copied independently, with null mapped to empty.
                        .IcPagamentoC = CType(dr("Ic_Pagamento_C"), String)
                    Else
                        .IcPagamentoC = String.Empty
                    End If
                    If dr("Ic_Preco_C") IsNot DBNull.Value Then
                        .IcPrecoC = CType(dr("Ic_Preco_C"), String)
                    Else
                        .IcPrecoC = String.Empty
                    End If
                    If dr("Ic_Recebimento_C") IsNot DBNull.Value Then
                        .IcRecebimentoC = CType(dr("Ic_Recebimento_C"), String)
                    Else
                        .IcRecebimentoC = String.Empty
                    End If
                    If dr("Ic_Receita_A") IsNot DBNull.Value Then
                        .IcReceitaA = CType(dr("Ic_Receita_A"), String)
                    Else
                        .IcReceitaA = String.Empty
                    End If
                    If dr("Ic_Receita_C") IsNot DBNull.Value Then
                        .IcReceitaC = CType(dr("Ic_Receita_C"), String)
                    Else
                        .IcReceitaC = String.Empty
                    End If
                    If dr("Ic_Receita_E") IsNot DBNull.Value Then
                        .IcReceitaE = CType(dr("Ic_Receita_E"), String)
                    Else
                        .IcReceitaE = String.Empty
                    End If
                    If dr("Ic_Receita_I") IsNot DBNull.Value Then
                        .IcReceitaI = CType(dr("Ic_Receita_I"), String)
                    Else
                        .IcReceitaI = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_A") IsNot DBNull.Value Then
                        ' The Ic_ResgateCheque columns are separate from the Ic_ChequeTroco
                        ' columns above, and each group of four fills its own properties.
                        .IcResgateChequeA = CType(dr("Ic_ResgateCheque_A"), String)
                    Else
                        .IcResgateChequeA = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_C") IsNot DBNull.Value Then
                        .IcResgateChequeC = CType(dr("Ic_ResgateCheque_C"), String)
                    Else
                        .IcResgateChequeC = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_E") IsNot DBNull.Value Then
                        .IcResgateChequeE = CType(dr("Ic_ResgateCheque_E"), String)
                    Else
                        .IcResgateChequeE = String.Empty
                    End If
                    If dr("Ic_ResgateCheque_I") IsNot DBNull.Value Then
                        .IcResgateChequeI = CType(dr("Ic_ResgateCheque_I"), String)
                    Else
                        .IcResgateChequeI = String.Empty
                    End If
                    If dr("Ic_Resultado_C") IsNot DBNull.Value Then
                        .IcResultadoC = CType(dr("Ic_Resultado_C"), String)
                    Else
                        .IcResultadoC = String.Empty
                    End If
                    If dr("Ic_Saque_A") IsNot DBNull.Value Then
                        .IcSaqueA = CType(dr("Ic_Saque_A"), String)
                    Else
                        .IcSaqueA = String.Empty
                    End If
                    If dr("Ic_Saque_C") IsNot DBNull.Value Then
                        .IcSaqueC = CType(dr("Ic_Saque_C"), String)
                    Else
                        .IcSaqueC = String.Empty
                    End If
                    If dr("Ic_Saque_E") IsNot DBNull.Value Then
                        .IcSaqueE = CType(dr("Ic_Saque_E"), String)
                    Else
                        .IcSaqueE = String.Empty
                    End If
                    If dr("Ic_Saque_I") IsNot DBNull.Value Then
                        .IcSaqueI = CType(dr("Ic_Saque_I"), String)
                    Else
                        .IcSaqueI = String.Empty
                    End If
                    If dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce") IsNot DBNull.Value Then
                        ' A null day count becomes 0, indistinguishable from a stored zero. A
                        ' value outside the Int32 range makes CType throw and aborts the load.
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = CType(dr("Qt_MaximoDiasPermitidoGerarNfeDeNfce"), Int32)
                    Else
                        .QtMaximoDiasPermitidoGerarNfeDeNfce = 0
                    End If
                    ' Card-closing rights also use separate named columns instead of suffixes.
                    ' Null becomes empty for each of the four.
                    If dr("Ic_IncluirFechamentoCartao") IsNot DBNull.Value Then
                        .IcIncluirFechamentoCartao = CType(dr("Ic_IncluirFechamentoCartao"), String)
                    Else
                        .IcIncluirFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_AlterarFechamentoCartao") IsNot DBNull.Value Then
                        .IcAlterarFechamentoCartao = CType(dr("Ic_AlterarFechamentoCartao"), String)
                    Else
                        .IcAlterarFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_ConsultarFechamentoCartao") IsNot DBNull.Value Then
                        .IcConsultarFechamentoCartao = CType(dr("Ic_ConsultarFechamentoCartao"), String)
                    Else
                        .IcConsultarFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_ExcluirFechamentoCartao") IsNot DBNull.Value Then
                        .IcExcluirFechamentoCartao = CType(dr("Ic_ExcluirFechamentoCartao"), String)
                    Else
                        .IcExcluirFechamentoCartao = String.Empty
                    End If
                    If dr("Ic_ExcluirItemDeNfce") IsNot DBNull.Value Then
                        ' Ic_ExcluirItemDeNfce, Ic_CancelarNfce and Ic_InutilizarNfce are three
                        ' separate single columns with no suffix split. Each is copied as text, or
                        ' as empty on null.
                        .IcExcluirItemDeNfce = CType(dr("Ic_ExcluirItemDeNfce"), String)
                    Else
                        .IcExcluirItemDeNfce = String.Empty
                    End If
                    If dr("Ic_CancelarNfce") IsNot DBNull.Value Then
                        .IcCancelarNfce = CType(dr("Ic_CancelarNfce"), String)
                    Else
                        .IcCancelarNfce = String.Empty
                    End If
                    If dr("Ic_InutilizarNfce") IsNot DBNull.Value Then
                        .IcInutilizarNfce = CType(dr("Ic_InutilizarNfce"), String)
                    Else
                        .IcInutilizarNfce = String.Empty
                    End If
                    If dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial") IsNot DBNull.Value Then
                        ' This is one more unsuffixed Ic_Permitido flag. Like the others it is
                        ' stored as text, so a bit column produces "True" or "False" rather than 1
                        ' or 0.
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = CType(dr("Ic_PermitidoInformarDataAberturaCaixaNoGerencial"), String)
                    Else
                        .IcPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        ' A null checksum becomes 0, the same as a stored zero. The value is only
                        ' loaded here and is not checked against the other fields.
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        ' No_CheckSum is the last column read. After it the With block ends, and
                        ' the filled object is left in the local UsuarioBO for the Return below.
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            ' Every failure leaves the method through this rethrow, whether it comes from the data
            ' layer, a missing column or a failed CType. That includes a failure partway through
            ' the With block, so a half-filled user object is never returned. The Finally block
            ' below still runs first.
            Throw ex
        Finally
            ' dr stays Nothing when _obterUsuario throws, so Close is called only when a reader
            ' was actually obtained. This block runs on every path: a match, no match and an
            ' error.
            If dr IsNot Nothing Then
                ' Close discards any rows beyond the first that the data layer returned. A query
                ' yielding several rows still produces just one object, taken from whichever row
                ' came first in the result order.
                dr.Close()
            End If
        End Try

        ' The result is Nothing when no row matched; otherwise it is the object filled from the
        ' first row.
        Return UsuarioBO

    End Function
#End Region

#End Region


End Class
