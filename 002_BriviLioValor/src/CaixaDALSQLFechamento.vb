' Each function only builds SQL text with a StringBuilder and runs nothing itself. Two enumeration
' values, the open session situation and the PAF remnant origin, are written into the text as
' integers; every other value is a named parameter. The delete and the sum work on the same rows,
' so the sum shows whether a new posting left the session balanced. The two fuelling checks return
' rows only when something is inconsistent, so an empty result means the session passes. The stock
' statement is a single batch whose statements share the temporary table #CaixaPV, so it has to
' run as one command.
Imports System.Text

''' <summary>
''' SQL text for the closing steps of a cash session that CaixaDALSqlServer.4 runs: removing and
''' summing the session's management-account entries, the open-session check for an employee,
''' the two fuelling consistency checks and the point-of-sale stock sales. Every value is a
''' parameter the caller binds (@CdPessoaUsuaria, @CdCaixa, @CdFuncionario, @DtAbertura,
''' @NoSequencial).
''' </summary>
Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Removes every LanContaGerencial entry of the session, the same rows
    ''' _incluirLancamentoContaGerencialSQL replaces when it posts the session again.
    ''' </summary>
    Friend Shared Function _excluirLancamentoContaGerencialSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        ' Filtering on both Cd_PessoaUsuaria and Cd_Caixa limits the delete to one user's session.
        ' Another user's session that has the same Cd_Caixa keeps its entries.
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Sum of the session's entries, 0 when there is none. Entries and their offsets cancel out,
    ''' so a correct posting sums to 0.
    ''' </summary>
    Friend Shared Function _somarLancamentoContaGerencialSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim sql As New StringBuilder
        ' Sum over no rows yields NULL, and IsNull turns that into 0. For example, entries of
        ' 150.00 and -150.00 give 0, while an entry of 150.00 with no offset gives 150.00.
        sql.AppendLine("SELECT IsNull(Sum(Vl_Lancamento),0) As Vl_Lancamento")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Number of the employee's sessions still open (Cd_Situacao 1). It runs after the session
    ''' being closed was saved, so that one no longer counts.
    ''' </summary>
    Friend Shared Function _existeOutrosCaixaAbertoParaFuncionarioSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT Count(*) As Qt_Caixa")
        sql.AppendLine("FROM   Caixa")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Funcionario = @CdFuncionario")
        ' AppendLine ends the line after "= ", so Append puts the enumeration's integer at the
        ' start of the next line. SQL treats the line break as whitespace, so the comparison still
        ' holds.
        sql.AppendLine("       And Cd_Situacao = ").Append(CInt(Enumerador.SituacaoCaixa.Aberto))
        ' Closes the line that holds the integer, so that any text appended later starts on a
        ' fresh line.
        sql.AppendLine("")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fuellings of the session marked as settled whose only coupon items are cancelled: the item
    ''' or its whole coupon is excluded and no other valid item settles the same fuelling.
    ''' </summary>
    Friend Shared Function _abastecimentoBaixadoComCupomOuItemCanceladoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        ' The inner joins drop fuellings that have no coupon item, and a NULL Ic_Baixado counts as
        ' not settled. A fuelling gives one row per cancelled item and coupon pair, so it can
        ' appear more than once. Example: fuelling 10 is settled and its only item, on coupon 55,
        ' is excluded, so it is reported. If it is later settled again on valid coupon 56, Not
        ' Exists fails and it is no longer reported.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       CupomFiscal.No_Impressora,")
        sql.AppendLine("       CupomFiscal.No_CupomFiscal,")
        sql.AppendLine("       CupomFiscal.Dt_Emissao")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And IsNull(Abastecimento.Ic_Baixado,0) <> 0")
        sql.AppendLine("       And (IsNull(CupomFiscal.Ic_Excluido,0) <> 0 Or IsNull(ItemCupomFiscal.Ic_Excluido,0) <> 0)")
        ' The valid-item search has no Cd_Caixa filter, so a valid coupon from any session of the
        ' same user clears the fuelling.
        sql.AppendLine("       And Not Exists(SELECT 1")
        sql.AppendLine("                      FROM   ItemCupomFiscal As ItemValido")
        sql.AppendLine("                             INNER JOIN CupomFiscal As CupomValido On CupomValido.Cd_PessoaUsuaria = ItemValido.Cd_PessoaUsuaria")
        sql.AppendLine("                                        And CupomValido.Dt_Emissao = ItemValido.Dt_Emissao")
        sql.AppendLine("                                        And CupomValido.No_CupomFiscal = ItemValido.No_CupomFiscal")
        sql.AppendLine("                                        And CupomValido.No_Impressora = ItemValido.No_Impressora")
        sql.AppendLine("                      WHERE  ItemValido.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                             And ItemValido.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("                             And IsNull(ItemValido.Ic_Excluido,0) = 0")
        sql.AppendLine("                             And IsNull(CupomValido.Ic_Excluido,0) = 0)")
        sql.AppendLine("ORDER BY CupomFiscal.Dt_Emissao, CupomFiscal.No_CupomFiscal")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fuellings settled by a valid coupon item of the session that belong to no session
    ''' themselves (Cd_Caixa empty). Remnants carried over by the PAF are not reported.
    ''' </summary>
    Friend Shared Function _abastecimentoNaoRemascenteBaixadoEmCupomSemCaixaSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        ' The query starts from the session's own valid coupons and items, then follows each item
        ' to its fuelling.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Cd_Bico,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       CupomFiscal.No_Impressora,")
        sql.AppendLine("       CupomFiscal.No_CupomFiscal,")
        sql.AppendLine("       CupomFiscal.Dt_Emissao")
        sql.AppendLine("FROM   CupomFiscal")
        sql.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("                  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                  And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Abastecimento.Cd_Abastecimento = ItemCupomFiscal.Cd_Abastecimento")
        sql.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And CupomFiscal.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        sql.AppendLine("       And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0")
        ' A fuelling linked to any session, even a different one, is not reported; only fuellings
        ' with no session at all are.
        sql.AppendLine("       And Abastecimento.Cd_Caixa Is Null")
        ' A NULL origin is compared as 0, so a fuelling with no origin is treated like any other
        ' origin value. As above, the enumeration's integer lands on the next line.
        sql.AppendLine("       And IsNull(Abastecimento.Tp_OrigemRegistro,0) <> ").Append(CInt(Enumerador.TpOrigemRegistro.RemanescentePAF))
        ' Ends the integer's line so that ORDER BY does not run on directly after the number.
        sql.AppendLine("")
        sql.AppendLine("ORDER BY CupomFiscal.Dt_Emissao, CupomFiscal.No_CupomFiscal")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fills the sales columns of the point-of-sale stock rows (EstoquePV) of one employee,
    ''' sequence and date, as _ImportarEstoqueDeAberturaPVSQL created them: Qt_VendaCF from valid
    ''' coupon items of the employee's own sessions, Qt_VendaCFCaixaControlado from the sessions
    ''' whose stock this one controls, Qt_VendaNF from items of invoices of those sessions that
    ''' are not cancelled. Qt_TotalVenda is their sum and Qt_Fechamento the opening plus entries
    ''' and returns minus the sales. Sessions are matched by date only, as the parameter is bound.
    ''' </summary>
    Friend Shared Function _calcularVendasPVSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer,
                                                ByVal DtAbertura As Date, ByVal NoSequencial As Integer) As String
        ' The first part takes the employee's own sessions with this sequence, dated by their
        ' closing date or by their opening date while still open. Convert(Date) drops the time. So
        ' a session opened at 23:50 and closed at 00:10 the next day matches the later day only.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT Caixa.Cd_Caixa, 0 As Ic_Controlado")
        sql.AppendLine("INTO   #CaixaPV")
        sql.AppendLine("FROM   Caixa")
        sql.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Caixa.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And Caixa.No_Sequencial = @NoSequencial")
        sql.AppendLine("       And Convert(Date, IsNull(Caixa.Dt_Fechamento, Caixa.Dt_Abertura)) = @DtAbertura")
        ' UNION removes only identical rows. A session that matches both parts keeps two rows,
        ' because they differ in Ic_Controlado.
        sql.AppendLine("UNION")
        sql.AppendLine("SELECT Caixa.Cd_Caixa, 1 As Ic_Controlado")
        sql.AppendLine("FROM   Caixa")
        sql.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Controlled sessions are matched through the controller columns instead of
        ' Cd_Funcionario, No_Sequencial and the session's own dates.
        sql.AppendLine("       And Caixa.Cd_FuncionarioControladorEstoquePv = @CdFuncionario")
        sql.AppendLine("       And Caixa.No_SequencialControladorEstoquePv = @NoSequencial")
        sql.AppendLine("       And Convert(Date, Caixa.Dt_AberturaControladorEstoquePv) = @DtAbertura")
        sql.AppendLine("")
        ' Each column is filled by a subquery correlated to the EstoquePV row's user and product.
        ' IsNull turns a product with no sales into 0 instead of NULL.
        sql.AppendLine("Update EstoquePV")
        sql.AppendLine("SET    Qt_VendaCF = IsNull((SELECT Sum(ItemCupomFiscal.Qt_Unidade)")
        sql.AppendLine("                             FROM   CupomFiscal")
        sql.AppendLine("                                    INNER JOIN #CaixaPV On #CaixaPV.Cd_Caixa = CupomFiscal.Cd_Caixa And #CaixaPV.Ic_Controlado = 0")
        sql.AppendLine("                                    INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                             WHERE  CupomFiscal.Cd_PessoaUsuaria = EstoquePV.Cd_PessoaUsuaria")
        sql.AppendLine("                                    And ItemCupomFiscal.Cd_Produto = EstoquePV.Cd_Produto")
        sql.AppendLine("                                    And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        sql.AppendLine("                                    And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0),0),")
        sql.AppendLine("       Qt_VendaCFCaixaControlado = IsNull((SELECT Sum(ItemCupomFiscal.Qt_Unidade)")
        sql.AppendLine("                             FROM   CupomFiscal")
        sql.AppendLine("                                    INNER JOIN #CaixaPV On #CaixaPV.Cd_Caixa = CupomFiscal.Cd_Caixa And #CaixaPV.Ic_Controlado = 1")
        sql.AppendLine("                                    INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("                                               And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                                               And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                             WHERE  CupomFiscal.Cd_PessoaUsuaria = EstoquePV.Cd_PessoaUsuaria")
        sql.AppendLine("                                    And ItemCupomFiscal.Cd_Produto = EstoquePV.Cd_Produto")
        sql.AppendLine("                                    And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        sql.AppendLine("                                    And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0),0),")
        ' This join does not test Ic_Controlado, so invoices from own sessions and from controlled
        ' sessions both count in Qt_VendaNF.
        sql.AppendLine("       Qt_VendaNF = IsNull((SELECT Sum(ItemNotaSaida.Qt_Unidade)")
        sql.AppendLine("                             FROM   NotaSaida")
        sql.AppendLine("                                    INNER JOIN #CaixaPV On #CaixaPV.Cd_Caixa = NotaSaida.Cd_Caixa")
        sql.AppendLine("                                    INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                             WHERE  NotaSaida.Cd_PessoaUsuaria = EstoquePV.Cd_PessoaUsuaria")
        sql.AppendLine("                                    And ItemNotaSaida.Cd_Produto = EstoquePV.Cd_Produto")
        sql.AppendLine("                                    And IsNull(NotaSaida.Ic_Cancelada,0) = 0")
        sql.AppendLine("                                    And IsNull(ItemNotaSaida.Ic_Excluido,0) = 0),0)")
        sql.AppendLine("WHERE  EstoquePV.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EstoquePV.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EstoquePV.No_Sequencial = @NoSequencial")
        sql.AppendLine("       And EstoquePV.Dt_Abertura = @DtAbertura")
        sql.AppendLine("")
        ' This is a separate UPDATE because expressions in one SET read the column values from
        ' before that statement. Computing the totals in the first UPDATE would use the old sales
        ' figures. Example: opening 100, entries 20, returns 5, coupon sales 30, controlled sales
        ' 10, invoice sales 5 give Qt_TotalVenda 45 and Qt_Fechamento 80.
        sql.AppendLine("Update EstoquePV")
        sql.AppendLine("SET    Qt_TotalVenda = IsNull(Qt_VendaCF,0) + IsNull(Qt_VendaCFCaixaControlado,0) + IsNull(Qt_VendaNF,0),")
        sql.AppendLine("       Qt_Fechamento = IsNull(Qt_Abertura,0) + IsNull(Qt_Entrada,0) + IsNull(Qt_Devolucao,0)")
        sql.AppendLine("                       - (IsNull(Qt_VendaCF,0) + IsNull(Qt_VendaCFCaixaControlado,0) + IsNull(Qt_VendaNF,0))")
        sql.AppendLine("WHERE  EstoquePV.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EstoquePV.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EstoquePV.No_Sequencial = @NoSequencial")
        sql.AppendLine("       And EstoquePV.Dt_Abertura = @DtAbertura")
        sql.AppendLine("")
        ' Drops the temporary table as the last step of the same batch that created it.
        sql.AppendLine("DROP TABLE #CaixaPV")
        Return sql.ToString
    End Function

End Class
