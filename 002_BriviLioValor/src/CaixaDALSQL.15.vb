' Builds Transact-SQL repair batches that fix inconsistent rows belonging to one cash register
' (Caixa) of one user company. Each shared function only assembles and returns text; nothing here
' opens a connection or runs a command. Every batch uses the named parameters @CdPessoaUsuaria and
' @CdCaixa, so the caller must bind both before running it. Most statements filter on the very
' condition they correct, so running a batch a second time finds fewer or no rows. The batches
' share no state and can run in any order.
Option Strict Off
Option Explicit On

Imports BriviLio.Valor.Entidades
Imports BriviLio.Valor.Util
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions
Imports System.Text
Imports Newtonsoft.Json
Imports System.Environment
Imports BriviLio.Valor.Comum

Partial Class CaixaDALSQL

    Friend Shared Function _corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescenteSQL() As String
        Dim vstr As New StringBuilder

        vstr.AppendLine("UPDATE  CupomFiscal")
        vstr.AppendLine("Set     Cd_Caixa = Abastecimento.Cd_Caixa,")
        vstr.AppendLine("        Ic_RemanescentePAF = 0")
        vstr.AppendLine("FROM    CupomFiscal")
        vstr.AppendLine("        INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        vstr.AppendLine("                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        vstr.AppendLine("                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        vstr.AppendLine("        INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And Abastecimento.Cd_Abastecimento = ItemCupomFiscal.Cd_Abastecimento")
        vstr.AppendLine("WHERE   CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("        And Abastecimento.Cd_Caixa = @CdCaixa")
        ' Requiring a nonzero flag and a NULL Cd_Caixa makes the fix one-shot: once a coupon is
        ' updated, it no longer matches.
        vstr.AppendLine("        And CupomFiscal.Ic_RemanescentePAF <> 0")
        vstr.AppendLine("        And CupomFiscal.Cd_Caixa Is NULL")
        vstr.AppendLine("")

        Return vstr.ToString()

    End Function

    ''' <summary>
    ''' Copies the freight-letter value onto each receipt of the register that is linked to a
    ''' CartaFrete with a different amount. For example, a receipt of 148.50 tied to a letter of
    ''' 150.00 becomes 150.00, and equal pairs are left untouched. The INNER JOIN on Caixa limits
    ''' the update to receipts whose register row exists.
    ''' </summary>
    Friend Shared Function _corrigeValorRecebimentoDivergenteValorCartaFreteSQL() As String
        Dim vstr As New StringBuilder

        vstr.AppendLine("Update Recebimento")
        vstr.AppendLine("Set    Vl_Recebimento = CartaFrete.Vl_CartaFrete")
        vstr.AppendLine("FROM   Caixa")
        vstr.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        vstr.AppendLine("       INNER JOIN CartaFrete On CartaFrete.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And CartaFrete.Cd_SequencialCartaFrete = Recebimento.Cd_SequencialCartaFrete")
        vstr.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And CartaFrete.Vl_CartaFrete <> Recebimento.Vl_Recebimento")
        vstr.AppendLine("")

        Return vstr.ToString()

    End Function

    ''' <summary>
    ''' Two UPDATEs in one batch mark this register's dispensings as settled (Ic_Baixado = 1) when
    ''' they are still 0 and already invoiced. The first statement covers dispensings that appear on
    ''' a coupon item where both the item and the coupon have Ic_Excluido = 0. The second covers
    ''' dispensings that appear on an output-note item.
    ''' </summary>
    Friend Shared Function _corrigeAbastecimentoBaixadoComoPendenteSQL() As String
        Dim vstr As New StringBuilder

        vstr.AppendLine("UPDATE Abastecimento")
        vstr.AppendLine("Set    Ic_Baixado = 1")
        vstr.AppendLine("FROM   Abastecimento")
        vstr.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        vstr.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        vstr.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        vstr.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        vstr.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And Ic_Baixado = 0")
        vstr.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        vstr.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        vstr.AppendLine("")

        ' Second pass over the same table. A dispensing already set to 1 by the first statement is
        ' skipped here by the Ic_Baixado = 0 filter.
        vstr.AppendLine("Update Abastecimento")
        vstr.AppendLine("Set    Ic_Baixado = 1")
        vstr.AppendLine("FROM   Abastecimento")
        vstr.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        vstr.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        vstr.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        vstr.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And Ic_Baixado = 0")
        ' Only notes whose No_StatusNFe is one of these three literal values count as invoicing
        ' the dispensing. Notes with any other status leave it pending.
        vstr.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        vstr.AppendLine("")


        Return vstr.ToString()

    End Function

    ''' <summary>
    ''' Removes payment receipts of document type 20 in the register that no longer back a coupon or
    ''' note, and removes receipts linked to excluded coupons. The batch runs in a fixed order. Link
    ''' rows go first so the orphan tests can match, then temporary key sets are captured, then
    ''' dependants are deleted before the Recebimento rows they point to.
    ''' </summary>
    Friend Shared Function _corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfceSQL() As String
        Dim vstr As New StringBuilder
        ' Rnd returns a Single in [0,1). Stripping comma, minus and dot turns, say, "0,7055475"
        ' into "07055475", giving a temporary table name such as #RecebimentoSemCupom07055475.
        Dim vtmpRecebeSemCupom = "#RecebimentoSemCupom" & Replace(Replace(Replace(CStr(Rnd(1000)), ",", ""), "-", ""), ".", "")
        ' Uses a separate Rnd call, so the two temporary tables get different suffixes within one
        ' batch.
        Dim vtmpRecebeCupom = "#TempRecebimentoCupom" & Replace(Replace(Replace(CStr(Rnd(1000)), ",", ""), "-", ""), ".", "")


        ' Unlinks receipts from this register's notes whose Cd_Operacao is the literal 91. Those
        ' receipts then have no RecebimentoNotaSaida row, which lets the next DELETE treat them as
        ' orphans.
        vstr.AppendLine("Delete RecebimentoNotaSaida")
        vstr.AppendLine("FROM   NotaSaida")
        vstr.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        vstr.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        vstr.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And NotaSaida.Cd_Operacao IN(91)")
        vstr.AppendLine("")

        ' Deletes type-20, non-supply receipts of the register that have no row in any of five
        ' link tables. The LEFT JOINs with IS NULL tests express "no matching row". IsNull treats
        ' a NULL Ic_Suprimento as 0.
        vstr.AppendLine("DELETE Recebimento")
        vstr.AppendLine("FROM   Recebimento")
        vstr.AppendLine("       INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        vstr.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN  RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        ' ChequeTroco is joined twice under different aliases because a cheque can point to a
        ' receipt either as its supply or as its change receipt. Both links must be absent for the
        ' receipt to be deleted.
        vstr.AppendLine("       LEFT JOIN  ChequeTroco As ChequeSuprimento ON ChequeSuprimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ChequeSuprimento.No_RecebimentoSuprimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN  ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ChequeTroco.No_RecebimentoTroco = Recebimento.No_Recebimento")
        vstr.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Recebimento.Tp_DocDebito = 20")
        vstr.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And RecebimentoNotaSaida.No_Recebimento IS NULL")
        vstr.AppendLine("       And RecebimentoCupom.No_Recebimento IS NULL")
        vstr.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        vstr.AppendLine("       And ChequeSuprimento.No_RecebimentoSuprimento IS NULL")
        vstr.AppendLine("       And ChequeTroco.No_RecebimentoTroco IS NULL")
        vstr.AppendLine("       And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        vstr.AppendLine("")

        ' Captures the keys of type-20 receipts of the register that match the filters below into
        ' the first temporary table. The four deletes that follow join on this fixed key set, so
        ' every link table and Recebimento lose exactly the same receipts.
        vstr.AppendLine("Select   Recebimento.Cd_PessoaUsuaria,")
        vstr.AppendLine("         Recebimento.No_Recebimento")
        vstr.AppendLine("INTO     " & vtmpRecebeSemCupom)
        vstr.AppendLine("FROM     Recebimento")
        vstr.AppendLine("         LEFT JOIN RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("         LEFT JOIN CupomFiscal On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        vstr.AppendLine("                   And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        vstr.AppendLine("                   And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        vstr.AppendLine("         LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("         LEFT JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        vstr.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        vstr.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        vstr.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        vstr.AppendLine("         And CupomFiscal.No_CupomFiscal Is NULL")
        vstr.AppendLine("         And NotaSaida.No_Nota Is NULL")
        vstr.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,3)")
        vstr.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        vstr.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        vstr.AppendLine("         And Not (Recebimento.Cd_Caixa Is null)")
        vstr.AppendLine("")

        ' Dependent rows in RecebimentoCupom, RecebimentoPeloECF and RecebimentoNotaSaida are
        ' deleted before the parent receipts, so no link is left pointing at a removed receipt.
        vstr.AppendLine("Delete   RecebimentoCupom")
        vstr.AppendLine("FROM     RecebimentoCupom")
        vstr.AppendLine("         INNER JOIN " & vtmpRecebeSemCupom & " On " & vtmpRecebeSemCupom & ".Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And " & vtmpRecebeSemCupom & ".No_Recebimento = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("")
        vstr.AppendLine("Delete   RecebimentoPeloECF")
        vstr.AppendLine("FROM     RecebimentoPeloECF")
        vstr.AppendLine("         INNER JOIN " & vtmpRecebeSemCupom & " On " & vtmpRecebeSemCupom & ".Cd_PessoaUsuaria = RecebimentoPeloECF.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And " & vtmpRecebeSemCupom & ".No_Recebimento = RecebimentoPeloECF.No_Recebimento")
        vstr.AppendLine("")

        vstr.AppendLine("")
        vstr.AppendLine("Delete   RecebimentoNotaSaida")
        vstr.AppendLine("FROM     RecebimentoNotaSaida")
        vstr.AppendLine("         INNER JOIN " & vtmpRecebeSemCupom & " On " & vtmpRecebeSemCupom & ".Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And " & vtmpRecebeSemCupom & ".No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        vstr.AppendLine("")

        vstr.AppendLine("")
        ' Parent receipts are deleted last, using the same captured keys.
        vstr.AppendLine("Delete   Recebimento")
        vstr.AppendLine("FROM     Recebimento")
        vstr.AppendLine("         INNER JOIN " & vtmpRecebeSemCupom & " On " & vtmpRecebeSemCupom & ".Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And " & vtmpRecebeSemCupom & ".No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("")

        ' Runs only when the register has no dispensings at all. It does not delete the ECF
        ' record: it nulls that record's receipt number, detaching it from type-20 non-supply
        ' receipts that have no coupon link.
        vstr.AppendLine("If Not EXISTS(Select * FROM Abastecimento WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria  And Cd_Caixa = @CdCaixa)")
        vstr.AppendLine("Update   RecebimentoPeloECF")
        vstr.AppendLine("Set      No_Recebimento = Null")
        vstr.AppendLine("WHERE    RecebimentoPeloECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("         And RecebimentoPeloECF.No_Recebimento In (Select Recebimento.No_Recebimento")
        vstr.AppendLine("                                                   FROM   Recebimento")
        vstr.AppendLine("                                                          LEFT JOIN RecebimentoCupom On Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                                                                    And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("                                                   WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("                                                          And Recebimento.Tp_DocDebito = 20")
        vstr.AppendLine("                                                          And RecebimentoCupom.No_Recebimento Is Null")
        vstr.AppendLine("                                                          And Ic_Suprimento = 0)")
        vstr.AppendLine("")

        ' Same guard as the previous statement. It deletes type-20, non-supply receipts of the
        ' register that have no coupon, note, dispensing or TEF link. The inner query reuses the
        ' name Recebimento, and its own FROM scopes that name to the subquery.
        vstr.AppendLine("If Not EXISTS(Select * FROM Abastecimento WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria  And Cd_Caixa = @CdCaixa)")
        vstr.AppendLine("DELETE")
        vstr.AppendLine("FROM     Recebimento")
        vstr.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("         And Recebimento.No_Recebimento In (Select Recebimento.No_Recebimento")
        vstr.AppendLine("                                            FROM   Recebimento")
        vstr.AppendLine("                                                   LEFT JOIN RecebimentoCupom On Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                                                             And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("                                                   LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                                                             And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("                                                   LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                                                             And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("                                                   LEFT JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                                                             And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("                                            WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("                                                   And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("                                                   And Recebimento.Tp_DocDebito = 20")
        vstr.AppendLine("                                                   And RecebimentoCupom.No_Recebimento Is Null")
        vstr.AppendLine("                                                   And RecebimentoNotaSaida.No_Recebimento Is Null")
        vstr.AppendLine("                                                   And Abastecimento.No_Recebimento Is NULL")
        vstr.AppendLine("                                                   And TransacaoTEF.No_Recebimento Is NULL")
        vstr.AppendLine("                                                   And Ic_Suprimento = 0)")
        vstr.AppendLine("")

        ' Copies every coupon link of this register's coupons whose Ic_Excluido is nonzero into
        ' the second temporary table. IsNull makes a NULL flag count as not excluded, so those
        ' coupons are skipped.
        vstr.AppendLine("Select RecebimentoCupom.*")
        vstr.AppendLine("INTO   " & vtmpRecebeCupom & "")
        vstr.AppendLine("FROM   Caixa")
        vstr.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        vstr.AppendLine("       INNER JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And RecebimentoCupom.No_Impressora = CupomFiscal.No_Impressora")
        vstr.AppendLine("                  And RecebimentoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        vstr.AppendLine("                  And RecebimentoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        vstr.AppendLine("       INNER JOIN Recebimento On  Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And IsNull(CupomFiscal.Ic_Excluido,0) <> 0")
        vstr.AppendLine("")

        ' Matches only on company and receipt number. Every RecebimentoCupom row of a captured
        ' receipt goes, including any link to a coupon that is not excluded.
        vstr.AppendLine("DELETE RecebimentoCupom")
        vstr.AppendLine("FROM   RecebimentoCupom")
        vstr.AppendLine("       INNER JOIN " & vtmpRecebeCupom & " On " & vtmpRecebeCupom & ".Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And " & vtmpRecebeCupom & ".No_Recebimento = RecebimentoCupom.No_Recebimento")
        vstr.AppendLine("")

        vstr.AppendLine("DELETE RecebimentoPeloECF")
        vstr.AppendLine("FROM   RecebimentoPeloECF")
        vstr.AppendLine("       INNER JOIN " & vtmpRecebeCupom & " On " & vtmpRecebeCupom & ".Cd_PessoaUsuaria = RecebimentoPeloECF.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And " & vtmpRecebeCupom & ".No_Recebimento = RecebimentoPeloECF.No_Recebimento")
        vstr.AppendLine("")

        ' Card-sale rows hanging off the captured receipts are removed before the receipts
        ' themselves.
        vstr.AppendLine("DELETE VendaCartao")
        vstr.AppendLine("FROM   VendaCartao")
        vstr.AppendLine("       INNER JOIN " & vtmpRecebeCupom & " On " & vtmpRecebeCupom & ".Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And " & vtmpRecebeCupom & ".No_Recebimento = VendaCartao.No_Recebimento")
        vstr.AppendLine("")

        ' Deletes the receipts that paid excluded coupons, after all their dependent rows above
        ' are gone.
        vstr.AppendLine("DELETE Recebimento")
        vstr.AppendLine("FROM   Recebimento")
        vstr.AppendLine("       INNER JOIN " & vtmpRecebeCupom & " On " & vtmpRecebeCupom & ".Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And " & vtmpRecebeCupom & ".No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("")

        ' Final sweep over receipts of the register whose Ds_Autorizacao equals the literal
        ' 'Pré-Abastecimento'. They are deleted only when they have no TEF, note or cheque link
        ' and are not a supply. This statement does not test RecebimentoCupom, and it has no
        ' Tp_DocDebito filter.
        vstr.AppendLine("DELETE Recebimento")
        vstr.AppendLine("FROM   Recebimento")
        vstr.AppendLine("       LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN  ChequeTroco As ChequeSuprimento ON ChequeSuprimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ChequeSuprimento.No_RecebimentoSuprimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       LEFT JOIN  ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ChequeTroco.No_RecebimentoTroco = Recebimento.No_Recebimento")
        vstr.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And Recebimento.Ds_Autorizacao = 'Pré-Abastecimento'")
        vstr.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        vstr.AppendLine("       And RecebimentoNotaSaida.No_Recebimento IS NULL")
        vstr.AppendLine("       And ChequeSuprimento.No_RecebimentoSuprimento IS NULL")
        vstr.AppendLine("       And ChequeTroco.No_RecebimentoTroco IS NULL")
        vstr.AppendLine("       And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        vstr.AppendLine("")

        Return vstr.ToString()

    End Function

    ''' <summary>
    ''' Aligns electronic receipts with the receipt type configured for their acquirer and card
    ''' brand. It then registers acquirer/brand pairs that have no configuration yet, and fills in
    ''' the card holder name on certain TEF transactions. The UPDATE runs before the INSERT, so
    ''' pairs added in this run do not affect this run's type correction.
    ''' </summary>
    Friend Shared Function _corrigeFormaDeRecebimentoEletronicoSQL() As String
        Dim vstr As New StringBuilder

        vstr.AppendLine("UPDATE Recebimento")
        ' The receipt type comes from the ParametroRecebimentoTEF row whose acquirer name and
        ' brand name equal the transaction's Nm_Rede and Nm_Bandeira.
        vstr.AppendLine("SET    Cd_TipoRecebimento = ParametroRecebimentoTEF.Cd_TipoRecebimento")
        vstr.AppendLine("From   Recebimento")
        vstr.AppendLine("       INNER JOIN TransacaoTef ON TransacaoTef.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And TransacaoTef.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("       INNER JOIN ParametroRecebimentoTEF ON ParametroRecebimentoTEF.Cd_PessoaUsuaria = TransacaoTef.Cd_PessoaUsuaria")
        vstr.AppendLine("                  And ParametroRecebimentoTEF.Nm_Adquirente = TransacaoTef.Nm_Rede")
        vstr.AppendLine("                  And ParametroRecebimentoTEF.Nm_Bandeira = TransacaoTef.Nm_Bandeira")
        vstr.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        vstr.AppendLine("       And TransacaoTef.No_TipoTransacao = 1")
        ' Only transactions of type 1 with no cancelling transaction recorded drive the
        ' correction.
        vstr.AppendLine("       And TransacaoTef.No_TransacaoTEFDeCancelamento IS NULL")
        ' A parameter row with a NULL Cd_TipoRecebimento never satisfies this inequality, so newly
        ' registered pairs change nothing until a type is filled in.
        vstr.AppendLine("       And Recebimento.Cd_TipoRecebimento <> ParametroRecebimentoTEF.Cd_TipoRecebimento")
        vstr.AppendLine("")

        ' Inserts only the key columns. The new rows act as placeholders that a later run of the
        ' UPDATE above can use once their Cd_TipoRecebimento is set.
        vstr.AppendLine("INSERT INTO ParametroRecebimentoTEF (Cd_PessoaUsuaria,Nm_Adquirente,Nm_Bandeira)")
        ' DISTINCT keeps a pair used by many transactions from being inserted more than once in
        ' the same run.
        vstr.AppendLine("SELECT   Distinct")
        vstr.AppendLine("         TransacaoTef.Cd_PessoaUsuaria,")
        vstr.AppendLine("         TransacaoTef.Nm_Rede As Nm_Adquirente,")
        vstr.AppendLine("         TransacaoTef.Nm_Bandeira As Nm_Bandeira")
        vstr.AppendLine("From     Recebimento")
        vstr.AppendLine("         INNER JOIN TransacaoTef ON TransacaoTef.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And TransacaoTef.No_Recebimento = Recebimento.No_Recebimento")
        vstr.AppendLine("         LEFT JOIN  ParametroRecebimentoTEF ON ParametroRecebimentoTEF.Cd_PessoaUsuaria = TransacaoTef.Cd_PessoaUsuaria")
        vstr.AppendLine("                    And ParametroRecebimentoTEF.Nm_Adquirente = TransacaoTef.Nm_Rede")
        vstr.AppendLine("                    And ParametroRecebimentoTEF.Nm_Bandeira = TransacaoTef.Nm_Bandeira")
        vstr.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vstr.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        ' The LEFT JOIN plus these NULL tests keep only the acquirer/brand pairs that have no
        ' parameter row yet, which stops a rerun from adding duplicates.
        vstr.AppendLine("         And ParametroRecebimentoTEF.Cd_PessoaUsuaria IS NULL")
        vstr.AppendLine("         And ParametroRecebimentoTEF.Nm_Adquirente IS NULL")
        vstr.AppendLine("         And ParametroRecebimentoTEF.Nm_Bandeira IS NULL")
        ' A comparison with '' is not true for NULL, so transactions with a NULL or empty network
        ' or brand name are both left out.
        vstr.AppendLine("         And TransacaoTef.Nm_Rede <> ''")
        vstr.AppendLine("         And TransacaoTef.Nm_Bandeira <> ''")
        vstr.AppendLine("")

        ' Fills a missing holder name from the card register. The brand name is matched against
        ' TipoCartao.Nm_TipoCartao, and the transaction's No_BinCartao against Cartao.Cd_Cartao.
        ' The filter has no Cd_Caixa condition, so it covers every register of the company.
        vstr.AppendLine("UPDATE TransacaoTEF")
        vstr.AppendLine("SET    Nm_Portador = Cartao.Nm_Pessoa")
        vstr.AppendLine("FROM   TransacaoTEF")
        vstr.AppendLine("       INNER JOIN TipoCartao ON TipoCartao.Nm_TipoCartao = TransacaoTEF.Nm_Bandeira")
        vstr.AppendLine("       INNER JOIN Cartao ON Cartao.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        vstr.AppendLine("                 And Cartao.Cd_TipoCartao = TipoCartao.Cd_TipoCartao")
        vstr.AppendLine("                 And Cartao.Cd_Cartao = TransacaoTEF.No_BinCartao")
        vstr.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Limited to transactions whose network is the literal 'CALU', whose holder name is still
        ' NULL and whose No_AndamentoTransacaoTEF is 11 or 12. After one run the filled rows no
        ' longer match.
        vstr.AppendLine("       And TransacaoTEF.Nm_Rede = 'CALU'")
        vstr.AppendLine("       And TransacaoTEF.Nm_Portador IS NULL")
        vstr.AppendLine("      And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
        vstr.AppendLine("")

        Return vstr.ToString()

    End Function

End Class
