' Builds T-SQL text for checks and adjustments made around closing a caixa. Each Shared function
' fills a StringBuilder line by line and returns the text without running it. The statements name
' their inputs as @CdPessoaUsuaria, @CdCaixa, @CdFuncionario, @DtAbertura and @NoSequencial, so
' the caller must bind those parameters on the command; values reach the SQL only through those
' parameters, never as literal text. Several strings are multi-statement batches whose steps run
' in the written order and depend on it, such as an UPDATE that must precede a DELETE, or an
' INSERT that must precede the UPDATE filling it. One builder branches on a calculation mode and
' returns one of two different queries.
Imports System.Text

Partial Friend Class CaixaDALSQL

#Region "_inconsistenciaVendaTEFNoFechamentoCaixaSQL"

    ''' <summary>
    ''' Returns one query listing the divergences of a single caixa, each row tagged in
    ''' Ds_Divergencia. Five SELECTs are stacked with UNION and UNION ALL, so every branch must keep
    ''' the same 14 columns in the same order and compatible types, with constant 0 or NULL filling
    ''' the columns a branch does not use. The column names of the result come from the first
    ''' branch.
    ''' </summary>
    Friend Shared Function _inconsistenciaVendaTEFNoFechamentoCaixaSQL() As String

        ' Utilizado para localizar divergências na venda com TEF

        Dim Ret As New StringBuilder

        ' Branch 1 groups by Recebimento and compares Vl_Recebimento with the sum of its
        ' TransacaoTEF rows. For example, a Recebimento of 100 with TEF rows of 60 and 30 gives a
        ' Sum of 90 and is reported with the smallest No_TransacaoTEF of the two.
        Ret.AppendLine("-- Recebimento X TransacaoTEF")
        Ret.AppendLine("SELECT   'RECEBIMENTO DIVERGENTE DE TRANSACAO TEF' As Ds_Divergencia,")
        Ret.AppendLine("         -- Caixa")
        Ret.AppendLine("         Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         -- Abastecimento")
        Ret.AppendLine("         0 As Cd_Abastecimento,")
        Ret.AppendLine("         0 As Vl_Abastecimento,")
        Ret.AppendLine("         -- TransacaoTEF")
        Ret.AppendLine("         Min(TransacaoTEF.No_TransacaoTEF) As No_TransacaoTEF,")
        Ret.AppendLine("         Sum(TransacaoTEF.Vl_Transacao) As Vl_Transacao,")
        Ret.AppendLine("         -- Recebimento")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento,")
        Ret.AppendLine("         -- Recebimento cupom")
        Ret.AppendLine("         0 As No_Impressora,")
        Ret.AppendLine("         0 As No_CupomFiscal,")
        Ret.AppendLine("         NULL As Dt_Emissao,")
        Ret.AppendLine("         0 As Vl_RecebimentoCupom")
        Ret.AppendLine("FROM     Recebimento")
        Ret.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        Ret.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Ret.AppendLine("         LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        ' The status range 11 to 19 sits in the ON clause rather than in WHERE, so TEF rows
        ' outside it are discarded before grouping without removing the Recebimento itself from
        ' the join.
        Ret.AppendLine("                    And TransacaoTEF.No_AndamentoTransacaoTEF Between 11 And 19")
        Ret.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        ' Both tests read TransacaoTEF columns after a LEFT JOIN; a Recebimento with no matching
        ' TEF row has NULLs there and passes both, since IsNull turns a missing No_TipoTransacao
        ' into 1.
        Ret.AppendLine("         And TransacaoTEF.No_TransacaoTEFDeCancelamento IS NULL")
        Ret.AppendLine("         And IsNull(TransacaoTEF.No_TipoTransacao,1) = 1")
        Ret.AppendLine("GROUP BY Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento")
        ' When no TEF row matched, Sum is NULL and the <> comparison is not true, so such a
        ' Recebimento is not emitted by this branch; the Abastecimento case of a Recebimento with
        ' no TEF at all is reported by the third branch.
        Ret.AppendLine("HAVING   Recebimento.Vl_Recebimento <> Sum(TransacaoTEF.Vl_Transacao)")
        Ret.AppendLine("")
        ' UNION discards duplicate rows among the first three branches; the later UNION ALL
        ' operators are applied left to right, so every row of branches four and five is kept as
        ' it is.
        Ret.AppendLine("UNION")
        Ret.AppendLine("")
        Ret.AppendLine("-- Abastecimento baixado X RecebimentoCupom")
        ' Branch 2 reports Abastecimento rows with Ic_Baixado set whose Recebimento, in the chosen
        ' caixa, has neither a RecebimentoCupom nor a RecebimentoNotaSaida row; the IS NULL tests
        ' on the LEFT JOINed tables are what detect that absence.
        Ret.AppendLine("SELECT   'ABASTECIMENTO(RECEBIDO) SEM RECEBIMENTO NOTA' As Ds_Divergencia,")
        Ret.AppendLine("         -- Caixa")
        Ret.AppendLine("         Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         -- Abastecimento")
        Ret.AppendLine("         Abastecimento.Cd_Abastecimento,")
        Ret.AppendLine("         Abastecimento.Vl_Total As Vl_Abastecimento,")
        Ret.AppendLine("         -- TransacaoTEF")
        Ret.AppendLine("         0 As No_TransacaoTEF,")
        Ret.AppendLine("         0 As Vl_Transacao,")
        Ret.AppendLine("         -- Recebimento")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento,")
        Ret.AppendLine("         -- Recebimento cupom")
        Ret.AppendLine("         0 As No_Impressora,")
        Ret.AppendLine("         0 As No_CupomFiscal,")
        Ret.AppendLine("         NULL As Dt_Emissao,")
        Ret.AppendLine("         0 As Vl_RecebimentoCupom")
        Ret.AppendLine("FROM     Abastecimento")
        Ret.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        Ret.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        Ret.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Ret.AppendLine("         LEFT JOIN  RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        Ret.AppendLine("         LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        Ret.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Abastecimento.Ic_Baixado <> 0")
        Ret.AppendLine("         And RecebimentoCupom.No_Recebimento IS NULL")
        Ret.AppendLine("         And RecebimentoNotaSaida.No_Recebimento IS NULL")
        Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        Ret.AppendLine("")
        Ret.AppendLine("UNION")
        Ret.AppendLine("")
        ' Branch 3 takes the same settled Abastecimento rows but reports those whose Recebimento
        ' has no TransacaoTEF row at all; unlike branch 1, this join has no status range, so a TEF
        ' row in any status counts as a link.
        Ret.AppendLine("SELECT   'ABASTECIMENTO(RECEBIDO) SEM TRANSACAO TEF' As Ds_Divergencia,")
        Ret.AppendLine("         -- Caixa")
        Ret.AppendLine("         Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         -- Abastecimento")
        Ret.AppendLine("         Abastecimento.Cd_Abastecimento,")
        Ret.AppendLine("         Abastecimento.Vl_Total As Vl_Abastecimento,")
        Ret.AppendLine("         -- TransacaoTEF")
        Ret.AppendLine("         0 As No_TransacaoTEF,")
        Ret.AppendLine("         0 As Vl_Transacao,")
        Ret.AppendLine("         -- Recebimento")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento,")
        Ret.AppendLine("         -- Recebimento cupom")
        Ret.AppendLine("         0 As No_Impressora,")
        Ret.AppendLine("         0 As No_CupomFiscal,")
        Ret.AppendLine("         NULL As Dt_Emissao,")
        Ret.AppendLine("         0 As Vl_RecebimentoCupom")
        Ret.AppendLine("FROM     Abastecimento")
        Ret.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        Ret.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        Ret.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Ret.AppendLine("         LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        Ret.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Abastecimento.Ic_Baixado <> 0")
        Ret.AppendLine("         And TransacaoTEF.No_Recebimento IS NULL")
        Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        Ret.AppendLine("")
        Ret.AppendLine("UNION ALL")
        Ret.AppendLine("")
        ' Branch 4 has no outer join: every settled Abastecimento whose Recebimento in this caixa
        ' has Cd_TipoRecebimento 5 is reported, whatever else is linked to it.
        Ret.AppendLine("SELECT   'ABASTECIMENTO(RECEBIDO) EM DINHEIRO, DEVERIA SER TEF' As Ds_Divergencia,")
        Ret.AppendLine("         -- Caixa")
        Ret.AppendLine("         Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         -- Abastecimento")
        Ret.AppendLine("         Abastecimento.Cd_Abastecimento,")
        Ret.AppendLine("         Abastecimento.Vl_Total As Vl_Abastecimento,")
        Ret.AppendLine("         -- TransacaoTEF")
        Ret.AppendLine("         0 As No_TransacaoTEF,")
        Ret.AppendLine("         0 As Vl_Transacao,")
        Ret.AppendLine("         -- Recebimento")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento,")
        Ret.AppendLine("         -- Recebimento cupom")
        Ret.AppendLine("         0 As No_Impressora,")
        Ret.AppendLine("         0 As No_CupomFiscal,")
        Ret.AppendLine("         NULL As Dt_Emissao,")
        Ret.AppendLine("         0 As Vl_RecebimentoCupom")
        Ret.AppendLine("FROM     Abastecimento")
        Ret.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        Ret.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        Ret.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Ret.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Abastecimento.Ic_Baixado <> 0")
        Ret.AppendLine("        And Recebimento.Cd_TipoRecebimento = 5")
        Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        Ret.AppendLine("")
        Ret.AppendLine("UNION ALL")
        Ret.AppendLine("")
        ' Branch 5 joins Caixa through Abastecimento.Cd_Caixa instead of Recebimento.Cd_Caixa.
        ' Here @CdCaixa therefore selects the Abastecimento's caixa, and the Caixa columns
        ' describe it, while the Recebimento belongs to a different caixa.
        Ret.AppendLine("SELECT   'CAIXA DO ABASTECIMENTO DIFERENTE DO CAIXA DO RECEBIMENTO' As Ds_Divergencia,")
        Ret.AppendLine("         -- Caixa")
        Ret.AppendLine("         Pessoa.Nm_Pessoa,")
        Ret.AppendLine("         Caixa.Dt_Abertura,")
        Ret.AppendLine("         Caixa.No_Sequencial,")
        Ret.AppendLine("         -- Abastecimento")
        Ret.AppendLine("         Abastecimento.Cd_Abastecimento,")
        Ret.AppendLine("         Abastecimento.Vl_Total As Vl_Abastecimento,")
        Ret.AppendLine("         -- TransacaoTEF")
        Ret.AppendLine("         0 As No_TransacaoTEF,")
        Ret.AppendLine("         0 As Vl_Transacao,")
        Ret.AppendLine("         -- Recebimento")
        Ret.AppendLine("         Recebimento.No_Recebimento,")
        Ret.AppendLine("         Recebimento.Vl_Recebimento,")
        Ret.AppendLine("         -- Recebimento cupom")
        Ret.AppendLine("         0 As No_Impressora,")
        Ret.AppendLine("         0 As No_CupomFiscal,")
        Ret.AppendLine("         NULL As Dt_Emissao,")
        Ret.AppendLine("         0 As Vl_RecebimentoCupom")
        Ret.AppendLine("FROM     Abastecimento")
        Ret.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Caixa.Cd_Caixa = Abastecimento.Cd_Caixa")
        Ret.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Ret.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        Ret.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Unlike the other Abastecimento branches, this one does not test Ic_Baixado, so any
        ' Abastecimento tied to a Recebimento qualifies.
        Ret.AppendLine("         And Abastecimento.Cd_Caixa <> Recebimento.Cd_Caixa")
        Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")

        Return Ret.ToString()

    End Function

#End Region

#Region "_existeRecebimentoSemCupomOuNotaSaidaSQL"

    ''' <summary>
    ''' Returns a three-statement batch. It unlinks TEF rows, then deletes the caixa's Recebimento
    ''' rows that have no coupon, note or TEF, then selects those still lacking coupon and note so
    ''' the user can be warned. The order matters, because the DELETE's TEF test only sees the links
    ''' the UPDATE left in place.
    ''' </summary>
    Friend Shared Function _existeRecebimentoSemCupomOuNotaSaidaSQL() As String

        Dim Ret As New StringBuilder

        ' TransacaoTEF - Removendo o amarramento com o recebimento do fechamento de caixa para posterior remoção
        Ret.AppendLine("UPDATE   TransacaoTEF")
        ' This UPDATE is scoped only by @CdPessoaUsuaria and the listed statuses, not by @CdCaixa,
        ' so it clears No_Recebimento on matching TEF rows of every caixa of that
        ' Cd_PessoaUsuaria. The Recebimento rows they pointed at then lose that TEF link and can
        ' fall under the DELETE below.
        Ret.AppendLine("SET      No_Recebimento = NULL")
        Ret.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And No_AndamentoTransacaoTEF IN (0,1,2,22) -- Revisar esses andamentos")
        Ret.AppendLine(vbTab & "       And No_Recebimento IS NOT NULL")
        Ret.AppendLine("")

        ' Recebimento - Removendo
        Ret.AppendLine("DELETE   Recebimento")
        ' A DELETE with a FROM clause removes only Recebimento rows; the joined tables serve just
        ' to test what each Recebimento is linked to.
        Ret.AppendLine("FROM     Recebimento")
        Ret.AppendLine("         LEFT JOIN RecebimentoCupom  ON Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        ' Coupon presence is tested on CupomFiscal, not on RecebimentoCupom, so a Recebimento
        ' whose RecebimentoCupom row matches no CupomFiscal still counts as having no coupon and
        ' is deleted. The same holds for RecebimentoNotaSaida and NotaSaida.
        Ret.AppendLine("         LEFT JOIN CupomFiscal       ON RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        Ret.AppendLine("                   And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        Ret.AppendLine("                   And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        Ret.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        Ret.AppendLine("         LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        Ret.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")

        Ret.AppendLine(vbTab & vbTab & "     LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine(vbTab & vbTab & "               And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")

        Ret.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        ' Only Recebimento rows with Tp_DocDebito 20, a caixa set, and no suprimento flag are
        ' touched; a NULL Ic_Suprimento counts as 0.
        Ret.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        Ret.AppendLine("         And CupomFiscal.No_CupomFiscal IS NULL")
        Ret.AppendLine("         And NotaSaida.No_Nota IS NULL")

        Ret.AppendLine(vbTab & vbTab & "     And TransacaoTEF.No_TransacaoTEF IS NULL")

        Ret.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        Ret.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        Ret.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        Ret.AppendLine("")

        ' Totalização para alerta do usuário
        Ret.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        ' The final SELECT repeats the DELETE filters without the TEF condition. After the DELETE,
        ' the rows it returns are those kept only because a TransacaoTEF row still points at them,
        ' and each appears once per matching TEF row.
        Ret.AppendLine("         Recebimento.No_Recebimento")
        Ret.AppendLine("FROM     Recebimento")
        Ret.AppendLine("        LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine(vbTab & vbTab & "                      And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")

        Ret.AppendLine("         LEFT JOIN RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        Ret.AppendLine("                                     And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        Ret.AppendLine("         LEFT JOIN CupomFiscal       On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Ret.AppendLine("                                     And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        Ret.AppendLine("                                     And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        Ret.AppendLine("                                     And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        Ret.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        Ret.AppendLine("         LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        Ret.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        Ret.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")

        Ret.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        Ret.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        Ret.AppendLine("         And CupomFiscal.No_CupomFiscal Is Null")
        Ret.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        Ret.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        Ret.AppendLine("         And NotaSaida.No_Nota IS NULL")
        Ret.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")


        Return Ret.ToString()

    End Function

#End Region

#Region "_excluirResponsabilidadeDeCaixaFechadoSQL"

    ''' <summary>
    ''' Returns an UPDATE ... FROM that clears Bico.Cd_Caixa for Bico rows whose Caixa has
    ''' Cd_Situacao above 1, whose AutomacaoBomba has Ic_BloquearBicoQuandoFecharCaixa set, and
    ''' whose No_TipoControleResponsabilidade is 1.
    ''' </summary>
    Friend Shared Function _excluirResponsabilidadeDeCaixaFechadoSQL(ByVal CdPessoaUsuaria As Integer) As String

        Dim Ret As New StringBuilder

        ' Remove responsabilidade dos bicos de bomba que pertencem a caixas fechados quando a automação de bombas está configurada assim.
        ' A remoção de responsabilidade é importante para que sejam retornadas as pré-medições de bicos que pertencem a um caixa que foi fechado por outro usuário.

        Ret.AppendLine("Update Bico")
        Ret.AppendLine("Set    Cd_Caixa = Null")
        Ret.AppendLine("FROM   EmpresaUsuaria")
        Ret.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' Caixa is inner joined on Bico.Cd_Caixa, so a Bico already cleared no longer matches and
        ' a second run changes nothing. The EmpresaUsuaria join only requires an EmpresaUsuaria
        ' row for the same Cd_PessoaUsuaria.
        Ret.AppendLine("       INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        Ret.AppendLine("                  And Caixa.Cd_Caixa = Bico.Cd_Caixa")
        Ret.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        Ret.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        Ret.AppendLine("WHERE  AutomacaoBomba.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("       And AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa <> 0")
        Ret.AppendLine("       And Caixa.Cd_Situacao > 1")
        Ret.AppendLine("       And Bico.No_TipoControleResponsabilidade = 1")

        Return Ret.ToString

    End Function

#End Region

#Region "_ImportarEstoqueDeAberturaPVSQL"

    Friend Shared Function _ImportarEstoqueDeAberturaPVSQL(ByVal CdPessoaUsuaria As Integer,
                                                           ByVal CdFuncionario As Integer,
                                                           ByVal DtAbertura As Date,
                                                           ByVal NoSequencial As Integer) As String
        Dim Ret As New StringBuilder

        ' This INSERT has no column list, so the 17 selected values must match EstoquePV's column
        ' order exactly. Adding, removing or reordering a column in that table requires changing
        ' this list.
        Ret.AppendLine("INSERT INTO EstoquePV")
        Ret.AppendLine("SELECT Produto.Cd_PessoaUsuaria,")
        Ret.AppendLine("       @CdFuncionario As Cd_Funcionario,")
        Ret.AppendLine("       @NoSequencial As No_Sequencial,")
        Ret.AppendLine("       @DtAbertura As Dt_Abertura,")
        Ret.AppendLine("       Produto.Cd_Produto,")
        ' Eight positional zeros fill the columns that follow Cd_Produto, so which columns they
        ' set depends only on the table's column order.
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        Ret.AppendLine("       0,")
        ' Because PrecoProduto is LEFT JOINed, a Produto with no PrecoProduto row is inserted with
        ' a NULL price.
        Ret.AppendLine("       PrecoProduto.Vl_Preco,")
        Ret.AppendLine("       0 As Ic_Sincronizado,")
        Ret.AppendLine("       0 As No_Atualizacao,")
        Ret.AppendLine("       0 As No_BDFezAtualizacao")
        Ret.AppendLine("FROM   Produto")
        Ret.AppendLine("       LEFT JOIN EstoquePV On EstoquePV.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        Ret.AppendLine("                 And EstoquePV.Cd_Funcionario = @CdFuncionario")
        Ret.AppendLine("                 And EstoquePV.No_Sequencial = @NoSequencial")
        Ret.AppendLine("                 And EstoquePV.Dt_Abertura = @DtAbertura")
        Ret.AppendLine("                 And EstoquePV.Cd_Produto = Produto.Cd_Produto")
        Ret.AppendLine("       LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        Ret.AppendLine("     " & vbTab & "                     And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        Ret.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' This anti-join on EstoquePV makes the INSERT add only products that have no row for this
        ' opening yet, so rerunning the batch does not duplicate rows. Only Produto rows with
        ' Fl_VendBomba 0, Ic_Ativo 1 and No_Tipo 1 are taken.
        Ret.AppendLine("       And EstoquePV.Cd_Produto Is Null")
        Ret.AppendLine("       And Produto.Fl_VendBomba = 0")
        Ret.AppendLine("       And Produto.Ic_Ativo = 1")
        Ret.AppendLine("       And Produto.No_Tipo = 1")
        Ret.AppendLine("")
        ' The subquery takes, for the same @CdFuncionario and product, the latest EstoquePV row
        ' opened before @DtAbertura/@NoSequencial, so each EstoquePV row receives the Qt_Fechamento
        ' of the previous register, or 0 when it is NULL or no row matches.
        Ret.AppendLine("Update EstoquePV")
        Ret.AppendLine("SET    Qt_Abertura = IsNull((SELECT TOP 1 EstoquePVAnterior.Qt_Fechamento")
        Ret.AppendLine("                             FROM   EstoquePV As EstoquePVAnterior")
        Ret.AppendLine("                             WHERE  EstoquePVAnterior.Cd_PessoaUsuaria = EstoquePV.Cd_PessoaUsuaria")
        Ret.AppendLine("                                    And EstoquePVAnterior.Cd_Funcionario = @CdFuncionario")
        ' Example: for an opening with No_Sequencial 3 on day D, rows from day D with sequence 1
        ' and from an earlier day both qualify. The ORDER BY then picks day D sequence 1, while
        ' day D sequence 3 itself is excluded by the strict < test.
        Ret.AppendLine("                                    And (EstoquePVAnterior.Dt_Abertura < @DtAbertura")
        Ret.AppendLine("                                         Or (EstoquePVAnterior.Dt_Abertura = @DtAbertura And EstoquePVAnterior.No_Sequencial < @NoSequencial))")
        Ret.AppendLine("                                    And EstoquePVAnterior.Cd_Produto = EstoquePV.Cd_Produto")
        Ret.AppendLine("                             ORDER BY EstoquePVAnterior.Dt_Abertura DESC, EstoquePVAnterior.No_Sequencial DESC),0)")
        ' The WHERE covers all rows of the opening, including those that existed before the
        ' INSERT, so each run recomputes and overwrites their Qt_Abertura.
        Ret.AppendLine("WHERE  EstoquePV.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("       And EstoquePV.Cd_Funcionario = @CdFuncionario")
        Ret.AppendLine("       And EstoquePV.No_Sequencial = @NoSequencial")
        Ret.AppendLine("       And EstoquePV.Dt_Abertura = @DtAbertura")

        Return Ret.ToString
    End Function

#End Region

#Region "_valorRecebimentosEmDinheiroNaoSangradoSQL"

    ''' <summary>
    ''' Returns a query yielding Vl_RecebimentosEmDinheiroNaoSangrado for one caixa. Mode 2 selects
    ''' the two-entry formula; every other value, 0 and 1 included, selects the one-entry formula.
    ''' </summary>
    Friend Shared Function _valorRecebimentosEmDinheiroNaoSangradoSQL(ByVal CdPessoaUsuaria As Integer,
                                                                      ByVal CdCaixa As Integer,
                                                                      ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As String

        Dim Ret As New StringBuilder

        ' *******************************************************************************************
        ' No caixa, o valor procede da somatória de TODOS os lançamentos que possuem vinculação à 
        ' Caixa Geral
        ' Com isso, englobamos suprimentos, recebimentos, devoluções de cartão, cheques trocos
        '   que foram utilizados em recebimento, etc
        ' 1) Conquanto essa é a mecânica do lançamento padrão, essa modalidade não funciona 
        '    apropriadamente para controle de caixa
        '    A modalidade é chamada de 1 Lançamento que movimenta as contas
        ' 2) A modalidade NÃO validada chamada de 2 Lançamentos que movimentam as contas e
        '    o caixa realiza um lançamento de ajuste
        ' *******************************************************************************************

        If NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then

            ' *****************************************
            ' Modo de 2 lançamentos
            ' *****************************************

            Ret.AppendLine("SELECT   (SELECT  IsNull(Sum(IsNull(Vl_ConferenciaDeSangria,Sangria.Vl_Sangria)),0)")
            ' The mode 2 result is Sangria sum plus SangriaNaoRegistrada sum minus the
            ' LanCaixaGeral entries that no Recebimento references. Each Sangria counts
            ' Vl_ConferenciaDeSangria when that is not NULL, otherwise Vl_Sangria, and both sums
            ' take only Cd_TipoRecebimento 5 and Cd_TipoSangria 1 or 3. Example: Sangria of 300
            ' (conferred 290) and 100, SangriaNaoRegistrada of 50 and unreferenced entries of 400
            ' give 290 + 100 + 50 − 400 = 40.
            Ret.AppendLine("          FROM    Sangria")
            Ret.AppendLine("          WHERE   Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            Ret.AppendLine("                  And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
            Ret.AppendLine("                  And Sangria.Cd_TipoRecebimento = 5")
            Ret.AppendLine("                  And Sangria.Cd_TipoSangria IN (1,3)) +")
            Ret.AppendLine("         (SELECT  IsNull(Sum(SangriaNaoRegistrada.Vl_Sangria),0)")
            Ret.AppendLine("          FROM    SangriaNaoRegistrada")
            Ret.AppendLine("          WHERE   SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            Ret.AppendLine("                  And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa")
            Ret.AppendLine("                  And SangriaNaoRegistrada.Cd_TipoRecebimento = 5")
            Ret.AppendLine("                  And SangriaNaoRegistrada.Cd_TipoSangria IN (1,3)) -")
            ' The LEFT JOIN with the IS NULL test keeps only LanCaixaGeral entries that no
            ' Recebimento references through No_LancamentoCaixaGeral. Each subquery is wrapped in
            ' IsNull(...,0), so an empty set adds 0 instead of turning the whole expression NULL.
            Ret.AppendLine("         (SELECT  IsNull(Sum(LanCaixaGeral.Vl_Lancamento),0)")
            Ret.AppendLine("          FROM    LanCaixaGeral")
            Ret.AppendLine("                 LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
            Ret.AppendLine("                           And Recebimento.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
            Ret.AppendLine("          WHERE   LanCaixaGeral.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            Ret.AppendLine("                  And LanCaixaGeral.Cd_Caixa = Caixa.Cd_Caixa")
            Ret.AppendLine("                 And Recebimento.No_LancamentoCaixaGeral IS NULL) As Vl_RecebimentosEmDinheiroNaoSangrado")

            ' Selecting from Caixa yields one row when the caixa exists and none otherwise.
            Ret.AppendLine("FROM     Caixa")
            Ret.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Ret.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")

        Else

            ' *****************************************
            ' Modo de 1 lançamentos
            ' *****************************************

            Ret.AppendLine("SELECT   IsNull(SUM(Recebimento.Vl_Recebimento),0) +")
            ' The mode 1 result is the sum of type 5 Recebimento values plus Vl_SobraSangria,
            ' minus Vl_FaltaSangria, minus LanCaixaGeral entries with No_SequenciaLancamentoCaixa
            ' 1 or 3. For example, 500 + 10 − 0 − 450 = 60. The two Caixa columns have no IsNull,
            ' so a NULL in either makes the result NULL.
            Ret.AppendLine("         Caixa.Vl_SobraSangria -")
            Ret.AppendLine("         Caixa.Vl_FaltaSangria -")
            Ret.AppendLine("         (SELECT  IsNull(Sum(LanCaixaGeral.Vl_Lancamento),0)")
            Ret.AppendLine("          FROM LanCaixaGeral")
            Ret.AppendLine("          WHERE LanCaixaGeral.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            Ret.AppendLine("                  And LanCaixaGeral.Cd_Caixa = Recebimento.Cd_Caixa")
            Ret.AppendLine("                  And LanCaixaGeral.No_SequenciaLancamentoCaixa IN(1,3)) As Vl_RecebimentosEmDinheiroNaoSangrado")

            ' The FROM is Recebimento filtered to type 5, so a caixa with no such Recebimento
            ' returns no row at all rather than a 0, and the caller must handle the empty result.
            ' The GROUP BY collapses any matching rows into one.
            Ret.AppendLine("FROM     Recebimento")
            Ret.AppendLine("         INNER JOIN Caixa ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
            Ret.AppendLine("                    And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
            Ret.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Ret.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            Ret.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
            Ret.AppendLine("GROUP BY Caixa.Vl_SobraSangria,")
            Ret.AppendLine("         Caixa.Vl_FaltaSangria,")
            Ret.AppendLine("         Recebimento.Cd_PessoaUsuaria,")
            Ret.AppendLine("         Recebimento.Cd_Caixa")

        End If

        Return Ret.ToString

    End Function

#End Region

#Region "_quantidadeChequeTrocoNaoUtilizadoSQL"

    ''' <summary>
    ''' Returns a query that counts ChequeTroco rows with No_Estado other than 4 attached to
    ''' suprimento Recebimento rows of one caixa, and sums those Recebimento values.
    ''' </summary>
    Friend Shared Function _quantidadeChequeTrocoNaoUtilizadoSQL(ByVal CdPessoaUsuaria As Integer,
                                                                 ByVal CdCaixa As Integer) As String

        Dim Ret As New StringBuilder

        Ret.AppendLine("SELECT   Isnull(COUNT(*),0) As Quantidade,")
        Ret.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As SomaDeVl_Recebimento")
        Ret.AppendLine("FROM     Recebimento")
        Ret.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' Each result row is a ChequeTroco joined to its Recebimento through
        ' No_RecebimentoSuprimento, so Quantidade counts ChequeTroco rows. A Recebimento
        ' referenced by two of them adds its Vl_Recebimento twice to SomaDeVl_Recebimento. The
        ' TipoRecebimento join only requires the Recebimento's type row to exist.
        Ret.AppendLine("         INNER JOIN ChequeTroco On ChequeTroco.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Ret.AppendLine("                    AND ChequeTroco.No_RecebimentoSuprimento = Recebimento.No_Recebimento")
        Ret.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Ret.AppendLine("         AND Recebimento.Cd_Caixa = @CdCaixa")
        ' Suprimento is tested as non-zero, with NULL treated as 0, and Recebimento rows of value
        ' 0 are skipped.
        Ret.AppendLine("         AND IsNull(Recebimento.Ic_Suprimento,0) <> 0")
        Ret.AppendLine("         AND Recebimento.Vl_Recebimento <> 0")
        ' The last clause uses Append, not AppendLine, so the returned text ends without a line
        ' break; anything appended after it must begin with whitespace.
        Ret.Append("         And ChequeTroco.No_Estado <> ").Append(4)

        Return Ret.ToString()

    End Function

#End Region

#Region "_valorSuprimentoEmDinheiroNaoLancadoCaixaGeralSQL"

    ''' <summary>
    ''' Returns a query summing type 5 suprimento Recebimento values of one caixa that have no
    ''' LanCaixaGeral entry yet; IsNull gives 0 when nothing matches.
    ''' </summary>
    Friend Shared Function _valorSuprimentoEmDinheiroNaoLancadoCaixaGeralSQL(ByVal CdCaixa As Integer) As String

        Dim Ret As New StringBuilder

        Ret.AppendLine("SELECT   IsNull(Sum(Vl_Recebimento),0) As SomaDeVl_Recebimento ")
        Ret.AppendLine("FROM     Recebimento")
        ' Only @CdCaixa is referenced, so it is the sole parameter the command needs.
        ' Ic_Suprimento must equal exactly 1 here, unlike the non-zero tests in the builders
        ' above.
        Ret.AppendLine("WHERE    Cd_Caixa = @CdCaixa")
        Ret.AppendLine("         And Cd_TipoRecebimento = 5")
        Ret.AppendLine("         And Ic_Suprimento = 1")
        Ret.AppendLine("         And No_LancamentoCaixaGeral IS NULL")

        Return Ret.ToString
    End Function

#End Region

End Class
