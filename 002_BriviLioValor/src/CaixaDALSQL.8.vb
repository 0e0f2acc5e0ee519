Imports System.Text

Partial Friend Class CaixaDALSQL

    Friend Shared Function _incluirVendaCartaoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim sql As New StringBuilder()

        sql.AppendLine("--1) Atualizar ou incluir recebiveis cartão")
        sql.AppendLine("--1.1) Cria tabela temporário, onde será incluído como deverá ser os valores das vendas cartão, ")
        sql.AppendLine("--     o conteúdo será utilizado posteriormente para incluir ou alterar a venda cartão")
        ' Dropping a leftover #Parcelas first lets the script run again on a connection that still
        ' holds one.
        sql.AppendLine("IF OBJECT_ID('tempdb..#Parcelas') IS NOT NULL")
        sql.AppendLine("   drop table #Parcelas")
        sql.AppendLine("")
        sql.AppendLine("   Create Table #Parcelas(")
        sql.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("    No_Recebimento int NOT NULL,")
        sql.AppendLine("    Cd_BandeiraCartao int NOT NULL,")
        sql.AppendLine("    Dt_Vencimento datetime NULL,")
        sql.AppendLine("    Dt_Fechamento datetime NULL,")
        sql.AppendLine("    Vl_VendaCartao money NULL,")
        sql.AppendLine("    No_Parcela int NOT NULL)")
        sql.AppendLine("")
        sql.AppendLine("-- 1.2 Insere as parcelas, quando parcelado")
        ' Each of the five blocks adds one row for every card receipt of this register whose brand
        ' has at least that many installments. A brand with more than five installments gets rows
        ' 1 to 5 only. The inner joins leave out receipts whose type has no card brand, and
        ' Qt_Parcelas of 0 yields no rows.
        sql.AppendLine("--1.2.1 Insere parcela 1")
        sql.AppendLine("INSERT INTO #Parcelas")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        ' Adding an integer to a datetime adds days, so installment k falls k times the brand's
        ' term after the receipt date. With a 30-day term, installment 3 is due 90 days later. Due
        ' date and closing date always get the same value.
        sql.AppendLine("         Recebimento.Dt_Recebimento + (1 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Vencimento,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (1 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Fechamento,")
        ' The first installment takes the rounding remainder, so the installments add up to the
        ' rounded total. For 100.00 in 3, 100/3 becomes 33.3333 as money and rounds to 33.33.
        ' Twice that is 66.66, so installment 1 is 33.34.
        sql.AppendLine("         Round(Recebimento.Vl_Recebimento,2) - (Round(Convert(Money,Recebimento.Vl_Recebimento / BandeiraCartao.Qt_Parcelas),2) * (BandeiraCartao.Qt_Parcelas -1)) As Vl_VendaCartao,")
        sql.AppendLine("         1 As No_Parcela")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And BandeiraCartao.Qt_Parcelas >= 1")
        sql.AppendLine("")
        sql.AppendLine("--1.2.2 Insere parcela 2")
        sql.AppendLine("INSERT INTO #Parcelas")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (2 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Vencimento,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (2 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Fechamento,")
        ' Once simplified, this is Round(V/N,2), the same amount that installment 1 subtracts N-1
        ' times. For 100.00 in 3 it gives 33.33, and 33.34 + 33.33 + 33.33 = 100.00.
        sql.AppendLine("         Round((Round(Recebimento.Vl_Recebimento,2) - (Round(Recebimento.Vl_Recebimento,2) - (Round(Convert(Money,Recebimento.Vl_Recebimento / BandeiraCartao.Qt_Parcelas),2) * (BandeiraCartao.Qt_Parcelas -1)))) / (BandeiraCartao.Qt_Parcelas -1),2) As Vl_VendaCartao,")
        sql.AppendLine("         2 As No_Parcela")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And BandeiraCartao.Qt_Parcelas >= 2")
        sql.AppendLine("")
        sql.AppendLine("--1.2.3 Insere parcela 3")
        sql.AppendLine("INSERT INTO #Parcelas")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (3 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Vencimento,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (3 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Fechamento,")
        sql.AppendLine("         Round((Round(Recebimento.Vl_Recebimento,2) - (Round(Recebimento.Vl_Recebimento,2) - (Round(Convert(Money,Recebimento.Vl_Recebimento / BandeiraCartao.Qt_Parcelas),2) * (BandeiraCartao.Qt_Parcelas -1)))) / (BandeiraCartao.Qt_Parcelas -1),2) As Vl_VendaCartao,")
        sql.AppendLine("         3 As No_Parcela")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And BandeiraCartao.Qt_Parcelas >= 3")
        sql.AppendLine("")
        sql.AppendLine("--1.2.4 Insere parcela 4")
        sql.AppendLine("INSERT INTO #Parcelas")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (4 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Vencimento,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (4 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Fechamento,")
        sql.AppendLine("         Round((Round(Recebimento.Vl_Recebimento,2) - (Round(Recebimento.Vl_Recebimento,2) - (Round(Convert(Money,Recebimento.Vl_Recebimento / BandeiraCartao.Qt_Parcelas),2) * (BandeiraCartao.Qt_Parcelas -1)))) / (BandeiraCartao.Qt_Parcelas -1),2) As Vl_VendaCartao,")
        sql.AppendLine("         4 As No_Parcela")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And BandeiraCartao.Qt_Parcelas >= 4")
        sql.AppendLine("")
        sql.AppendLine("--1.2.5 Insere parcela 5")
        sql.AppendLine("INSERT INTO #Parcelas")
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (5 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Vencimento,")
        sql.AppendLine("         Recebimento.Dt_Recebimento + (5 * BandeiraCartao.Qt_PrazoRecebimento) As Dt_Fechamento,")
        sql.AppendLine("         Round((Round(Recebimento.Vl_Recebimento,2) - (Round(Recebimento.Vl_Recebimento,2) - (Round(Convert(Money,Recebimento.Vl_Recebimento / BandeiraCartao.Qt_Parcelas),2) * (BandeiraCartao.Qt_Parcelas -1)))) / (BandeiraCartao.Qt_Parcelas -1),2) As Vl_VendaCartao,")
        sql.AppendLine("         5 As No_Parcela")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And BandeiraCartao.Qt_Parcelas >= 5")
        sql.AppendLine("")
        sql.AppendLine("--1.3 Atualiza a venda cartão que existir")
        ' Rows are matched on person, receipt and installment number, and only rows with a changed
        ' value are written. Where either side of a comparison is NULL the test is unknown, so
        ' that difference alone does not cause an update.
        sql.AppendLine("UPDATE VendaCartao")
        sql.AppendLine("SET    Cd_BandeiraCartao = #Parcelas.Cd_BandeiraCartao,")
        sql.AppendLine("       Dt_Vencimento = #Parcelas.Dt_Vencimento,")
        sql.AppendLine("       Dt_Fechamento = #Parcelas.Dt_Fechamento,")
        sql.AppendLine("       Vl_VendaCartao = #Parcelas.Vl_VendaCartao")
        sql.AppendLine("FROM   #Parcelas")
        sql.AppendLine("       INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = #Parcelas.Cd_PessoaUsuaria")
        sql.AppendLine("                  And VendaCartao.No_Recebimento = #Parcelas.No_Recebimento")
        sql.AppendLine("                  And VendaCartao.No_Parcela = #Parcelas.No_Parcela")
        sql.AppendLine("WHERE  VendaCartao.Cd_BandeiraCartao <> #Parcelas.Cd_BandeiraCartao")
        sql.AppendLine("       Or VendaCartao.Dt_Vencimento <> #Parcelas.Dt_Vencimento")
        sql.AppendLine("       Or VendaCartao.Dt_Fechamento <> #Parcelas.Dt_Fechamento")
        sql.AppendLine("       Or VendaCartao.Vl_VendaCartao <> #Parcelas.Vl_VendaCartao")
        sql.AppendLine("")
        sql.AppendLine("--1.4 Insere a venda cartão que não existe")
        sql.AppendLine("--1.4.1 Corrige o sequenciador geral")
        sql.AppendLine("Update   SequenciadorGeral")
        ' Aligns the counter with the table before numbering new rows. With an empty VendaCartao
        ' it becomes 1.
        sql.AppendLine("SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)")
        sql.AppendLine("WHERE    Nm_Atributo = 'Cd_VendaCartao'")
        sql.AppendLine("--1.4.2 Insere a venda cartão ")
        sql.AppendLine("INSERT INTO VendaCartao (No_Recebimento,Cd_PessoaUsuaria,Cd_BandeiraCartao,Cd_VendaCartao,Dt_Vencimento,Dt_Fechamento,Ic_Fechada,Vl_VendaCartao,No_Parcela)")
        sql.AppendLine("SELECT #Parcelas.No_Recebimento")
        sql.AppendLine("      ,#Parcelas.Cd_PessoaUsuaria")
        sql.AppendLine("      ,#Parcelas.Cd_BandeiraCartao")
        ' Row numbers start at 1 and are added to No_Sequencial, which was just set to MAX+1. With
        ' a current maximum of 40, the new ids are therefore 42, 43 and so on, and 41 is skipped.
        ' Ordering by No_Recebimento alone leaves the installments of one receipt in no fixed
        ' order among themselves, but every id stays distinct.
        sql.AppendLine("      ,ROW_NUMBER() OVER(ORDER BY #Parcelas.No_Recebimento ASC) + (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao') Cd_VendaCartao")
        sql.AppendLine("      ,#Parcelas.Dt_Vencimento")
        sql.AppendLine("      ,#Parcelas.Dt_Fechamento")
        ' New installments always start open.
        sql.AppendLine("      ,0 As Ic_Fechada")
        sql.AppendLine("      ,#Parcelas.Vl_VendaCartao")
        sql.AppendLine("      ,#Parcelas.No_Parcela")
        sql.AppendLine("FROM   #Parcelas")
        ' An installment counts as missing when no VendaCartao row has its person, receipt and
        ' installment number. The IS NULL test on Cd_BandeiraCartao picks out the unmatched side
        ' of the left join.
        sql.AppendLine("       LEFT JOIN  VendaCartao ON VendaCartao.Cd_PessoaUsuaria = #Parcelas.Cd_PessoaUsuaria")
        sql.AppendLine("                  And VendaCartao.No_Recebimento = #Parcelas.No_Recebimento")
        sql.AppendLine("                  And VendaCartao.No_Parcela = #Parcelas.No_Parcela")
        sql.AppendLine("WHERE  VendaCartao.Cd_BandeiraCartao IS NULL")
        sql.AppendLine("")
        sql.AppendLine("--1.4.3 Corrige o sequenciador geral")
        sql.AppendLine("Update   SequenciadorGeral")
        ' Moves the counter past the ids just written, so after inserting 42 and 43 it holds 44.
        ' It runs even when nothing was inserted.
        sql.AppendLine("SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)")
        sql.AppendLine("WHERE    Nm_Atributo = 'Cd_VendaCartao'")
        sql.AppendLine("")
        sql.AppendLine("--2) Excluir venda cartão gerada, mas posteriormente o Cd_TipoRecebimento foi alterado para recebimento que não é venda cartão")
        ' Removes installments of this register's receipts whose type now has no card brand. Rows
        ' with Cd_ContaAReceber set are kept.
        sql.AppendLine("DELETE   VendaCartao")
        sql.AppendLine("FROM     Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And TipoRecebimento.Cd_BandeiraCartao IS NULL")
        sql.AppendLine("         And VendaCartao.Cd_ContaAReceber IS NULL")
        sql.AppendLine("")
        sql.AppendLine("--3) Apaga a tabela temporária")
        sql.AppendLine("IF OBJECT_ID('tempdb..#Parcelas') IS NOT NULL")
        sql.AppendLine("   DROP TABLE #Parcelas")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Binds the same two parameters as the insert script. Deletes only open installments
    ''' (Ic_Fechada = 0) of this register's receipts whose type still joins to a card brand. Closed
    ''' installments stay, and receipts whose type lost its brand are not matched here.
    ''' </summary>
    Friend Shared Function _excluirVendaCartaoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim sql As New StringBuilder()
        sql.AppendLine("Delete VendaCartao")
        sql.AppendLine("FROM   VendaCartao")
        sql.AppendLine("WHERE  VendaCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And VendaCartao.Ic_Fechada = 0")
        sql.AppendLine("       And No_Recebimento IN (SELECT   A.No_Recebimento")
        sql.AppendLine("                              FROM     Recebimento A")
        sql.AppendLine("                                       INNER JOIN TipoRecebimento B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                   And B.Cd_TipoRecebimento = A.Cd_TipoRecebimento")
        sql.AppendLine("                                       INNER JOIN BandeiraCartao C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                  And C.Cd_BandeiraCartao = B.Cd_BandeiraCartao")
        sql.AppendLine("                              WHERE    A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                                       And A.Cd_Caixa = @CdCaixa)")

        Return sql.ToString()
    End Function


End Class
