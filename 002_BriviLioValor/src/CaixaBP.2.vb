' Loads one cash-register record (CaixaBO) from the database by a composite key of employee, user,
' opening date and sequence number, after checking that the current user may run a query. The
' method opens the shared BDados connection and gets a data reader from a data-access object built
' by FabricaDeDados. It then copies the first returned row column by column into a new CaixaBO,
' replacing each database NULL with a neutral default. The connection is opened before the
' permission check and closed in the Finally block, so the check and the read share one open
' connection and it is released on every exit path. When no row matches, the result is Nothing
' rather than an exception.
Imports System.Data.Common

Partial Public Class CaixaBP


    ''' <summary>
    ''' Returns the CaixaBO built from the first row the query returns, or Nothing when the key
    ''' matches no row. The parameters are ByRef, but this method only reads them and passes them to
    ''' _obter. Callers must handle a Nothing result as well as exceptions for an empty key, a
    ''' denied permission or a failed read.
    ''' </summary>
    Public Function Obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As CaixaBO

        ' The guard rejects only a completely empty key. Because And joins all four tests, the
        ' call is refused only when every part is at its default. With CdFuncionario = 5 and the
        ' other three left at 0, Date.MinValue and 0, the condition is False and the query still
        ' runs with the partial key.
        If CdFuncionario = 0 And CdPessoaUsuaria = 0 And DtAbertura = Date.MinValue And NoSequencial = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código para pesquisa")
        End If

        ' The data-access object comes from the factory rather than being created here, so the
        ' factory decides which ICaixaDAL implementation runs the query.
        Dim fabricaobj As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        ' Declared outside the Try so the Finally block can see it. It stays Nothing if a failure
        ' happens before _obter returns, which is why Finally tests it before closing.
        Dim drcaixa As DbDataReader = Nothing

        Dim objCaixa As CaixaBO = Nothing

        Try

            ' The connection is opened inside the Try, so the Finally block calls FecharConexao
            ' even when the open, the permission check or the query throws.
            BDados.AbrirConexao()

            ' The permission check runs after the connection is opened. A refusal throws
            ' ErroGenericoException, which passes through the Catch and leaves the method after
            ' the connection is closed, so no partial object is returned.
            If Not (_acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The same BDados instance is passed down, so the query runs on the connection opened
            ' above. The four key parts are forwarded unchanged, including any left at their
            ' defaults.
            drcaixa = fabricaobj._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)

            ' Only the first row is read, and any further rows the query returns are ignored. If
            ' Read returns False, the block is skipped and objCaixa stays Nothing.
            If (drcaixa.Read) Then

                ' The new object receives BDados, so it works against the same database object
                ' this class uses.
                Dim caixa As New CaixaBO(BDados)

                With caixa
                    ' Every column below follows the same rule. A database NULL becomes 0,
                    ' Decimal.Zero, Date.MinValue, String.Empty or False, and any other value is
                    ' converted with CInt, CByte, CDec, CDate, CStr or CBool. The column names
                    ' must match what the query in _obter returns, because the reader's indexer
                    ' throws IndexOutOfRangeException for a name it cannot find.
                    If Not drcaixa("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(drcaixa("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If
                    If Not drcaixa("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CInt(drcaixa("Cd_Funcionario"))
                    Else
                        .CdFuncionario = 0
                    End If
                    If Not drcaixa("Cd_FuncionarioControladorEstoquePv") Is DBNull.Value Then
                        .CdFuncionarioControladorEstoquePv = CInt(drcaixa("Cd_FuncionarioControladorEstoquePv"))
                    Else
                        .CdFuncionarioControladorEstoquePv = 0
                    End If
                    If Not drcaixa("Cd_FuncionarioEstoquePvAnterior") Is DBNull.Value Then
                        .CdFuncionarioEstoquePvAnterior = CInt(drcaixa("Cd_FuncionarioEstoquePvAnterior"))
                    Else
                        .CdFuncionarioEstoquePvAnterior = 0
                    End If
                    If Not drcaixa("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drcaixa("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drcaixa("Cd_Situacao") Is DBNull.Value Then
                        ' CByte throws OverflowException for a value outside 0 to 255, so a stored
                        ' code above that range makes the whole call fail instead of being
                        ' truncated. The same holds for every CByte column here, including the Fl_
                        ' flags and the No_Sequencial columns.
                        .CdSituacao = CByte(drcaixa("Cd_Situacao"))
                    Else
                        .CdSituacao = 0
                    End If
                    If Not drcaixa("Cd_TipoCaixa") Is DBNull.Value Then
                        .CdTipoCaixa = CByte(drcaixa("Cd_TipoCaixa"))
                    Else
                        .CdTipoCaixa = 0
                    End If
                    If Not drcaixa("Dt_Abertura") Is DBNull.Value Then
                        ' A NULL opening date becomes Date.MinValue, the same value the guard
                        ' above treats as "not supplied".
                        .DtAbertura = CDate(drcaixa("Dt_Abertura"))
                    Else
                        .DtAbertura = Date.MinValue
                    End If
                    If Not drcaixa("Dt_AberturaControladorEstoquePv") Is DBNull.Value Then
                        .DtAberturaControladorEstoquePv = CDate(drcaixa("Dt_AberturaControladorEstoquePv"))
                    Else
                        .DtAberturaControladorEstoquePv = Date.MinValue
                    End If
                    If Not drcaixa("Dt_AberturaEstoquePvAnterior") Is DBNull.Value Then
                        .DtAberturaEstoquePvAnterior = CDate(drcaixa("Dt_AberturaEstoquePvAnterior"))
                    Else
                        .DtAberturaEstoquePvAnterior = Date.MinValue
                    End If
                    If Not drcaixa("Dt_Fechamento") Is DBNull.Value Then
                        .DtFechamento = CDate(drcaixa("Dt_Fechamento"))
                    Else
                        .DtFechamento = Date.MinValue
                    End If
                    If Not drcaixa("Dt_LancamentoCaixaGeral") Is DBNull.Value Then
                        .DtLancamentoCaixaGeral = CDate(drcaixa("Dt_LancamentoCaixaGeral"))
                    Else
                        .DtLancamentoCaixaGeral = Date.MinValue
                    End If
                    If Not drcaixa("Fl_Conferido") Is DBNull.Value Then
                        .FlConferido = CByte(drcaixa("Fl_Conferido"))
                    Else
                        .FlConferido = 0
                    End If
                    If Not drcaixa("Fl_Recebimentos") Is DBNull.Value Then
                        .FlRecebimentos = CByte(drcaixa("Fl_Recebimentos"))
                    Else
                        .FlRecebimentos = 0
                    End If
                    If Not drcaixa("Fl_TotCombustiveisVendidos") Is DBNull.Value Then
                        .FlTotCombustiveisVendidos = CByte(drcaixa("Fl_TotCombustiveisVendidos"))
                    Else
                        .FlTotCombustiveisVendidos = 0
                    End If
                    If Not drcaixa("Fl_TotContasRec") Is DBNull.Value Then
                        .FlTotContasRec = CByte(drcaixa("Fl_TotContasRec"))
                    Else
                        .FlTotContasRec = 0
                    End If
                    If Not drcaixa("Fl_TotProdutosVend") Is DBNull.Value Then
                        .FlTotProdutosVend = CByte(drcaixa("Fl_TotProdutosVend"))
                    Else
                        .FlTotProdutosVend = 0
                    End If
                    If Not drcaixa("Fl_TotServicos") Is DBNull.Value Then
                        .FlTotServicos = CByte(drcaixa("Fl_TotServicos"))
                    Else
                        .FlTotServicos = 0
                    End If
                    If Not drcaixa("Fl_VendaCredito") Is DBNull.Value Then
                        .FlVendaCredito = CByte(drcaixa("Fl_VendaCredito"))
                    Else
                        .FlVendaCredito = 0
                    End If
                    If Not drcaixa("Hr_Abertura") Is DBNull.Value Then
                        ' The opening time is kept as text, separate from DtAbertura, so the date
                        ' and the time arrive in two different properties.
                        .HrAbertura = CStr(drcaixa("Hr_Abertura"))
                    Else
                        .HrAbertura = String.Empty
                    End If
                    If Not drcaixa("Hr_Fechamento") Is DBNull.Value Then
                        .HrFechamento = CStr(drcaixa("Hr_Fechamento"))
                    Else
                        .HrFechamento = String.Empty
                    End If
                    If Not drcaixa("Ic_Sincronizado") Is DBNull.Value Then
                        ' CBool turns any nonzero number into True and zero into False. A string
                        ' value has to parse as a boolean, or the conversion throws.
                        .IcSincronizado = CBool(drcaixa("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drcaixa("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos") Is DBNull.Value Then
                        ' These two mode columns are read as Integer with CInt. This method only
                        ' copies the numbers and does not act on what they select.
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = CInt(drcaixa("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos"))
                    Else
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
                    End If
                    If Not drcaixa("No_ModoControleEstoqueProdutos") Is DBNull.Value Then
                        .NoModoControleEstoqueProdutos = CInt(drcaixa("No_ModoControleEstoqueProdutos"))
                    Else
                        .NoModoControleEstoqueProdutos = 0
                    End If
                    If Not drcaixa("No_Sequencial") Is DBNull.Value Then
                        ' The sequence number is read back as a Byte, the same type as the
                        ' NoSequencial parameter used in the lookup.
                        .NoSequencial = CByte(drcaixa("No_Sequencial"))
                    Else
                        .NoSequencial = 0
                    End If
                    If Not drcaixa("No_SequencialControladorEstoquePv") Is DBNull.Value Then
                        .NoSequencialControladorEstoquePv = CByte(drcaixa("No_SequencialControladorEstoquePv"))
                    Else
                        .NoSequencialControladorEstoquePv = 0
                    End If
                    If Not drcaixa("No_SequencialEstoquePvAnterior") Is DBNull.Value Then
                        .NoSequencialEstoquePvAnterior = CByte(drcaixa("No_SequencialEstoquePvAnterior"))
                    Else
                        .NoSequencialEstoquePvAnterior = 0
                    End If
                    If Not drcaixa("Vl_AbastecimentosPendentes") Is DBNull.Value Then
                        ' Money columns go through CDec, so amounts keep exact decimal digits
                        ' instead of passing through floating point.
                        .VlAbastecimentosPendentes = CDec(drcaixa("Vl_AbastecimentosPendentes"))
                    Else
                        .VlAbastecimentosPendentes = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Comissao") Is DBNull.Value Then
                        .VlComissao = CDec(drcaixa("Vl_Comissao"))
                    Else
                        .VlComissao = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_CredOutroCaixa") Is DBNull.Value Then
                        .VlCredOutroCaixa = CDec(drcaixa("Vl_CredOutroCaixa"))
                    Else
                        .VlCredOutroCaixa = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_DebOutroCaixa") Is DBNull.Value Then
                        .VlDebOutroCaixa = CDec(drcaixa("Vl_DebOutroCaixa"))
                    Else
                        .VlDebOutroCaixa = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_DescontoCF") Is DBNull.Value Then
                        .VlDescontoCF = CDec(drcaixa("Vl_DescontoCF"))
                    Else
                        .VlDescontoCF = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Diferenca") Is DBNull.Value Then
                        .VlDiferenca = CDec(drcaixa("Vl_Diferenca"))
                    Else
                        .VlDiferenca = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_FaltaSangria") Is DBNull.Value Then
                        .VlFaltaSangria = CDec(drcaixa("Vl_FaltaSangria"))
                    Else
                        .VlFaltaSangria = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_OutrosCreditos") Is DBNull.Value Then
                        .VlOutrosCreditos = CDec(drcaixa("Vl_OutrosCreditos"))
                    Else
                        .VlOutrosCreditos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_OutrosDebitos") Is DBNull.Value Then
                        .VlOutrosDebitos = CDec(drcaixa("Vl_OutrosDebitos"))
                    Else
                        .VlOutrosDebitos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Recebimentos") Is DBNull.Value Then
                        .VlRecebimentos = CDec(drcaixa("Vl_Recebimentos"))
                    Else
                        .VlRecebimentos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Resultado") Is DBNull.Value Then
                        .VlResultado = CDec(drcaixa("Vl_Resultado"))
                    Else
                        .VlResultado = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_SobraSangria") Is DBNull.Value Then
                        .VlSobraSangria = CDec(drcaixa("Vl_SobraSangria"))
                    Else
                        .VlSobraSangria = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Suprimento") Is DBNull.Value Then
                        .VlSuprimento = CDec(drcaixa("Vl_Suprimento"))
                    Else
                        .VlSuprimento = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotCombustiveisVend") Is DBNull.Value Then
                        .VlTotCombustiveisVend = CDec(drcaixa("Vl_TotCombustiveisVend"))
                    Else
                        .VlTotCombustiveisVend = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotContasRec") Is DBNull.Value Then
                        .VlTotContasRec = CDec(drcaixa("Vl_TotContasRec"))
                    Else
                        .VlTotContasRec = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotCreditos") Is DBNull.Value Then
                        .VlTotCreditos = CDec(drcaixa("Vl_TotCreditos"))
                    Else
                        .VlTotCreditos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotDebitos") Is DBNull.Value Then
                        .VlTotDebitos = CDec(drcaixa("Vl_TotDebitos"))
                    Else
                        .VlTotDebitos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotProdutosVend") Is DBNull.Value Then
                        .VlTotProdutosVend = CDec(drcaixa("Vl_TotProdutosVend"))
                    Else
                        .VlTotProdutosVend = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_TotServicos") Is DBNull.Value Then
                        .VlTotServicos = CDec(drcaixa("Vl_TotServicos"))
                    Else
                        .VlTotServicos = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_Vales") Is DBNull.Value Then
                        .VlVales = CDec(drcaixa("Vl_Vales"))
                    Else
                        .VlVales = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_VendaCredito") Is DBNull.Value Then
                        .VlVendaCredito = CDec(drcaixa("Vl_VendaCredito"))
                    Else
                        .VlVendaCredito = Decimal.Zero
                    End If
                    If Not drcaixa("Vl_AjusteSangria") Is DBNull.Value Then
                        .VlAjusteSangria = CDec(drcaixa("Vl_AjusteSangria"))
                    Else
                        .VlAjusteSangria = Decimal.Zero
                    End If
                    If Not drcaixa("Nm_Funcionario") Is DBNull.Value Then
                        ' The name and description columns are copied as text alongside the codes
                        ' above. A NULL becomes an empty string, so callers cannot tell a missing
                        ' name from a blank one.
                        .NmFuncionario = CStr(drcaixa("Nm_Funcionario"))
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If Not drcaixa("Ds_Situacao") Is DBNull.Value Then
                        .DsSituacao = CStr(drcaixa("Ds_Situacao"))
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If Not drcaixa("Nm_TipoCaixa") Is DBNull.Value Then
                        .NmTipoCaixa = CStr(drcaixa("Nm_TipoCaixa"))
                    Else
                        .NmTipoCaixa = String.Empty
                    End If
                    If Not drcaixa("Ic_UniaoDeCaixa") Is DBNull.Value Then
                        .IcUniaoDeCaixa = CBool(drcaixa("Ic_UniaoDeCaixa"))
                    Else
                        .IcUniaoDeCaixa = False
                    End If
                    If Not drcaixa("Ds_Caixa") Is DBNull.Value Then
                        .DsCaixa = CStr(drcaixa("Ds_Caixa"))
                    Else
                        .DsCaixa = String.Empty
                    End If
                    If Not drcaixa("Vl_TotalEntrega") Is DBNull.Value Then
                        .VlTotalEntrega = CDec(drcaixa("Vl_TotalEntrega"))
                    Else
                        .VlTotalEntrega = Decimal.Zero
                    End If
                    If Not drcaixa("Cd_FolhaDePagamento") Is DBNull.Value Then
                        .CdFolhaDePagamento = CInt(drcaixa("Cd_FolhaDePagamento"))
                    Else
                        .CdFolhaDePagamento = 0
                    End If
                    If Not drcaixa("No_CheckSum") Is DBNull.Value Then
                        ' No_CheckSum is copied like any other column. Nothing in this method
                        ' compares it against the loaded values.
                        .NoCheckSum = CInt(drcaixa("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' The result is assigned only after every column has been copied. A conversion
                ' failure part way through therefore never leaves a half-filled object in
                ' objCaixa.
                objCaixa = caixa

            End If

        Catch ex As Exception

            ' Any exception, including the permission refusal, is rethrown to the caller after the
            ' Finally block runs. Nothing is logged or translated here.
            Throw (ex)

        Finally

            ' Runs on success and on failure alike, closing the connection opened at the start of
            ' the Try.
            BDados.FecharConexao()

            'Fecha o cursor do resultado
            If (drcaixa IsNot Nothing) Then
                ' The reader is closed only when _obter actually returned one. If the open or the
                ' permission check failed, drcaixa is still Nothing.
                drcaixa.Close()
            End If

        End Try

        ' Nothing here means no row matched the key. It never signals an error, since errors leave
        ' through the rethrow above.
        Return objCaixa

    End Function

End Class
