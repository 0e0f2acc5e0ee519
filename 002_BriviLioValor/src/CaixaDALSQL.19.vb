' Builds the text of SQL Server batches for the receipt reports of one till (Caixa), for the
' pending fuel total, and for the amount received of one receipt type. The two report builders
' work alike: each creates a session temp table, fills it from several INSERT…SELECT blocks, adds
' a total row computed from those rows, returns every row, and drops the table. Which blocks
' contribute rows depends on Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos. In mode 2
' sangria rows are listed, and in mode 1 the receipts of type 5 are listed with the till's surplus
' and shortfall. The methods only build text; the caller runs it and binds the @ parameters.
Imports System.Text

Partial Friend Class CaixaDALSQL


#Region "Informacoes"

    Friend Overloads Shared Function _consultarRecebimentoCaixaSinteticoN2SQL() As String

        Dim SQL As New StringBuilder

        ' The table is dropped first so that a copy left on the same connection, for example by a
        ' batch that failed before reaching its final drop, does not make CREATE TABLE fail.
        SQL.AppendLine("if object_id('tempdb..#RecebimentoCaixaN2') is not null")
        SQL.AppendLine("   drop table #RecebimentoCaixaN2")
        SQL.AppendLine("")

        SQL.AppendLine("CREATE TABLE #RecebimentoCaixaN2(")
        ' Ds_Orgem is used only for ordering: detail rows get 'A' and the total row gets 'Z', so
        ' the total sorts last. The final SELECT does not return it.
        SQL.AppendLine("    Ds_Orgem Varchar(1),")
        SQL.AppendLine("	No_TipoPagamento int NULL,")
        SQL.AppendLine("	Cd_TipoRecebimento int NOT NULL,")
        SQL.AppendLine("	Nm_GrupoRecebimento varchar(100) NOT NULL,")
        SQL.AppendLine("	Nm_TipoRecebimento varchar(100) NULL,")
        SQL.AppendLine("	Qt_Lancamentos int NULL,")
        SQL.AppendLine("	Vl_RecebimentoNaoTEF money NULL,")
        SQL.AppendLine("	Vl_RecebimentoTEF money NULL,")
        SQL.AppendLine("	Vl_TotalRecebimento money NULL) ")
        SQL.AppendLine("")

        ' The INSERT has no column list, so each SELECT must list its values in the same order as
        ' the CREATE TABLE above.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN2")
        SQL.AppendLine("SELECT   'A' As Ds_Orgem,")
        SQL.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
        ' Payment codes 0 to 5 map to fixed group labels. Any other code gets '' rather than NULL,
        ' because Nm_GrupoRecebimento is declared NOT NULL.
        SQL.AppendLine("         Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CRÉDITO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'DINHEIRO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
        SQL.AppendLine("              Else ''")
        SQL.AppendLine("         End As Nm_GrupoRecebimento,")
        SQL.AppendLine("		 TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Count(1) As Qt_Lancamentos,")
        ' The LEFT JOIN to TransacaOTEF decides the split. A receipt with a matching TEF row adds
        ' its value to the TEF column, and a receipt without one adds it to the non-TEF column.
        ' For example, 100.00 by TEF and 40.00 without TEF give 40.00, 100.00 and a total of
        ' 140.00.
        SQL.AppendLine("         SUM(Case When TransacaOTEF.No_Recebimento IS NULL Then Recebimento.Vl_Recebimento")
        SQL.AppendLine("		          Else 0")
        SQL.AppendLine("			 End ) Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("         SUM(Case When TransacaOTEF.No_Recebimento IS NOT NULL Then Recebimento.Vl_Recebimento")
        SQL.AppendLine("		          Else 0")
        SQL.AppendLine("			 End ) Vl_RecebimentoTEF,")
        SQL.AppendLine("		 Sum(Recebimento.Vl_Recebimento) As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("		 LEFT JOIN  TransacaOTEF ON TransacaOTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And TransacaOTEF.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        ' Type 5 receipts are left out of this block. In mode 1 they are reported by the third
        ' block together with the surplus and shortfall. In mode 2 no block in this batch lists
        ' them, and the sangria rows appear instead.
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
        SQL.AppendLine("		 And (TipoRecebimento.No_TipoPagamento = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        SQL.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Recebimento.Cd_TipoRecebimento")

        SQL.AppendLine("")
        ' Sangria rows are added only for a till in calculation mode 2. They are grouped by
        ' receipt type and sangria type, and their whole value is counted as non-TEF.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN2")
        SQL.AppendLine("SELECT   'A' As Ds_Orgem,")
        ' 998 is a fixed No_TipoPagamento assigned to sangria rows, so that the @NoTipoPagamento
        ' filter in the WHERE clause below can select or exclude them.
        SQL.AppendLine("         998 As No_TipoPagamento,")
        SQL.AppendLine("         Sangria.Cd_TipoRecebimento,")
        SQL.AppendLine("         'SANGRIA '+ Nm_TipoSangria As Nm_GrupoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Count(1) As Qt_Lancamentos,")
        SQL.AppendLine("         SUM(Sangria.Vl_Sangria) As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("		 0 As Vl_RecebimentoTEF,")
        SQL.AppendLine("		 SUM(Sangria.Vl_Sangria) As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Sangria ON Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        SQL.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 2")
        SQL.AppendLine("		 And (998 = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        SQL.AppendLine("GROUP BY Sangria.Cd_TipoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         Nm_TipoSangria")

        SQL.AppendLine("")
        ' In mode 1, the type 5 receipts form a single 'DINHEIRO' row. The till's Vl_SobraSangria
        ' is added to it and its Vl_FaltaSangria is subtracted. Because of the INNER JOIN, a till
        ' with no type 5 receipt produces no row here, so its surplus and shortfall are not shown.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN2")
        SQL.AppendLine("SELECT   'A' As Ds_Orgem,")
        SQL.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("         'DINHEIRO' As Nm_GrupoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Count(1) As Qt_Lancamentos,")
        ' Worked example: type 5 receipts totalling 450.00, a surplus of 0.00 and a shortfall of
        ' 10.00 give 440.00. Both the non-TEF and total columns use this figure.
        SQL.AppendLine("         IsNull(SUM(Recebimento.Vl_Recebimento),0) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("		 0 As Vl_RecebimentoTEF,")
        SQL.AppendLine("		 IsNull(SUM(Recebimento.Vl_Recebimento),0) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 1")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("		 And (TipoRecebimento.No_TipoPagamento = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        SQL.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        SQL.AppendLine("		 Recebimento.Cd_TipoRecebimento,")
        ' The two Caixa columns are in the GROUP BY so they can appear outside an aggregate. They
        ' come from the one filtered till row, so the grouping stays the same.
        SQL.AppendLine("         Caixa.Vl_SobraSangria,")
        SQL.AppendLine("		 Caixa.Vl_FaltaSangria")

        SQL.AppendLine("")
        ' The total row is built from the rows already in the temp table, so it must run after all
        ' the detail inserts. Its count and value columns sum every detail row, sangria rows
        ' included.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN2")
        SQL.AppendLine("SELECT   'Z' As Ds_Orgem,")
        SQL.AppendLine("         0 As No_TipoPagamento,")
        SQL.AppendLine("	     0 As Cd_TipoRecebimento,")
        SQL.AppendLine("	     'TOTAL' As Nm_GrupoRecebimento,")
        SQL.AppendLine("	     '' As Nm_TipoRecebimento,")
        SQL.AppendLine("	     Sum(Qt_Lancamentos) As Qt_Lancamentos,")
        SQL.AppendLine("	     Sum(Vl_RecebimentoNaoTEF) As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("	     Sum(Vl_RecebimentoTEF) As Vl_RecebimentoTEF,")
        SQL.AppendLine("	     Sum(Vl_TotalRecebimento) As Vl_TotalRecebimento")
        SQL.AppendLine("FROM #RecebimentoCaixaN2")

        SQL.AppendLine("")
        SQL.AppendLine("SELECT   No_TipoPagamento,")
        SQL.AppendLine("	     Cd_TipoRecebimento,")
        SQL.AppendLine("	     Nm_GrupoRecebimento,")
        SQL.AppendLine("	     Nm_TipoRecebimento,")
        SQL.AppendLine("	     Qt_Lancamentos,")
        SQL.AppendLine("	     Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("	     Vl_RecebimentoTEF,")
        SQL.AppendLine("	     Vl_TotalRecebimento")
        SQL.AppendLine("FROM     #RecebimentoCaixaN2")
        ' The order is total last, then by group label and receipt type name. Ties between rows
        ' with equal names have no set order.
        SQL.AppendLine("ORDER BY Ds_Orgem,")
        SQL.AppendLine("         Nm_GrupoRecebimento,")
        SQL.AppendLine("		 Nm_TipoRecebimento")

        SQL.AppendLine("")
        ' Dropping the table at the end frees it before the connection is reused.
        SQL.AppendLine("if object_id('tempdb..#RecebimentoCaixaN2') is not null")
        SQL.AppendLine("   drop table #RecebimentoCaixaN2")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarRecebimentoCaixaSinteticoN3SQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("if object_id('tempdb..#RecebimentoCaixaN3') is not null")
        SQL.AppendLine("   drop table #RecebimentoCaixaN3")
        SQL.AppendLine("")

        ' Fields that do not apply to a row's source are NULL. Receipt document fields and TEF
        ' fields are set only on receipt rows, and Cd_Sangria and No_Identificacao only on sangria
        ' rows.
        SQL.AppendLine("CREATE TABLE #RecebimentoCaixaN3(")
        SQL.AppendLine("    Ds_Orgem Varchar(1),")
        SQL.AppendLine("	Nm_GrupoRecebimento varchar(100) Not NULL,")
        SQL.AppendLine("	Nm_TipoRecebimento varchar(100) NULL,")
        SQL.AppendLine("	No_Recebimento int NULL,")
        SQL.AppendLine("	Cd_Cmc7Rec varchar(100) NULL,")
        SQL.AppendLine("	Cd_BancoRec int NULL,")
        SQL.AppendLine("	Cd_AgenciaRec int NULL,")
        SQL.AppendLine("	Cd_ContaRec varchar(100) NULL,")
        SQL.AppendLine("	Nm_IdDocumentoRec varchar(100) NULL,")
        SQL.AppendLine("	No_TransacaoTEF int NULL,")
        SQL.AppendLine("	No_Transacao bigint NULL,")
        SQL.AppendLine("	No_TransacaoCancelada varchar(100) NULL,")
        SQL.AppendLine("	Hr_TransacaoHost datetime NULL,")
        SQL.AppendLine("	Nm_Rede varchar(100) NULL,")
        SQL.AppendLine("	No_Autorizacao varchar(50) NULL,")
        SQL.AppendLine("	No_BinCartao int NULL,")
        SQL.AppendLine("	Cd_Sangria int NULL,")
        SQL.AppendLine("	No_Identificacao int NULL,")
        SQL.AppendLine("	Vl_RecebimentoNaoTEF money NULL,")
        SQL.AppendLine("	Vl_RecebimentoTEF money NULL,")
        SQL.AppendLine("	Vl_TotalRecebimento money NULL)")
        SQL.AppendLine("")

        ' Each non-type-5 receipt gives one row with no grouping. Its TEF fields stay NULL when
        ' the LEFT JOIN finds no TEF transaction.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN3")
        SQL.AppendLine("Select   'A' As Ds_Orgem,")
        SQL.AppendLine("         Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CRÉDITO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'DINHEIRO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
        SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
        SQL.AppendLine("              Else ''")
        SQL.AppendLine("         End As Nm_GrupoRecebimento,")
        SQL.AppendLine("		 TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Recebimento.No_Recebimento,")
        SQL.AppendLine("		 --Inicio Informações do Recebimento")
        SQL.AppendLine("         Recebimento.Cd_Cmc7Rec,")
        SQL.AppendLine("         Recebimento.Cd_BancoRec,")
        SQL.AppendLine("         Recebimento.Cd_AgenciaRec,")
        SQL.AppendLine("         Recebimento.Cd_ContaRec,")
        SQL.AppendLine("         Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("		 --Fim Informações do Recebimento")
        SQL.AppendLine("		 --Inicio Informações Transacao TEF")
        SQL.AppendLine("         No_TransacaoTEF,")
        SQL.AppendLine("         TransacaOTEF.No_Transacao,")
        SQL.AppendLine("         No_TransacaoCancelada,")
        SQL.AppendLine("         Hr_TransacaoHost,")
        SQL.AppendLine("		 TransacaOTEF.Nm_Rede,")
        ' Ds_Autorizacao is stored in the No_Autorizacao column because the INSERT matches columns
        ' by position, not by name.
        SQL.AppendLine("		 TransacaOTEF.Ds_Autorizacao,")
        SQL.AppendLine("		 TransacaOTEF.No_BinCartao,")
        SQL.AppendLine("		 --Fim Informações Transacao TEF")
        SQL.AppendLine("		 --Inicio Informações Sangria")
        SQL.AppendLine("         NULL As Cd_Sangria,")
        SQL.AppendLine("         NULL As No_Identificacao,")
        SQL.AppendLine("		 --Fim Informações Sangria")
        SQL.AppendLine("         Case When TransacaOTEF.No_Recebimento IS NULL Then Recebimento.Vl_Recebimento")
        SQL.AppendLine("		      Else 0")
        SQL.AppendLine("		 End Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("         Case When TransacaOTEF.No_Recebimento IS NOT NULL Then Recebimento.Vl_Recebimento")
        SQL.AppendLine("		      Else 0")
        SQL.AppendLine("		 End Vl_RecebimentoTEF,")
        SQL.AppendLine("		 Recebimento.Vl_Recebimento As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("		 LEFT JOIN  TransacaOTEF ON TransacaOTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And TransacaOTEF.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
        SQL.AppendLine("		 And (TipoRecebimento.No_TipoPagamento = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        ' The extra receipt-type filter narrows the detail to one type, typically the one chosen
        ' on a summary row. A value of 0 keeps all types.
        SQL.AppendLine("		 And (Recebimento.Cd_TipoRecebimento = @CdTipoRecebimento Or 0 = @CdTipoRecebimento)")

        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN3")
        ' Sangria detail rows appear only in mode 2, one row per sangria, with the whole value
        ' counted as non-TEF.
        SQL.AppendLine("SELECT   'A' As Ds_Orgem,")
        SQL.AppendLine("         'SANGRIA '+ Nm_TipoSangria As Nm_GrupoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        ' Sangria rows use 0 as No_Recebimento, so within the same group and type name they sort
        ' ahead of receipt rows, whose numbers are positive.
        SQL.AppendLine("         0 As No_Recebimento,")
        SQL.AppendLine("		 --Inicio Informações do Recebimento")
        SQL.AppendLine("         NULL As Cd_Cmc7Rec, ")
        SQL.AppendLine("         NULL As Cd_BancoRec,")
        SQL.AppendLine("         NULL As Cd_AgenciaRec,")
        SQL.AppendLine("         NULL As Cd_ContaRec,")
        SQL.AppendLine("         NULL As Nm_IdDocumentoRec,")
        SQL.AppendLine("		 --Fim Informações do Recebimento")
        SQL.AppendLine("    	 --Inicio Informações Transacao TEF")
        SQL.AppendLine("         NULL As No_TransacaoTEF,")
        SQL.AppendLine("         NULL As No_Transacao,")
        SQL.AppendLine("         NULL As No_TransacaoCancelada,")
        SQL.AppendLine("         NULL As Hr_TransacaoHost,")
        SQL.AppendLine("		 NULL As Nm_Rede,")
        SQL.AppendLine("		 NULL As No_Autorizacao,")
        SQL.AppendLine("		 NULL As No_BinCartao,")
        SQL.AppendLine("		 --Fim Informações Transacao TEF")
        SQL.AppendLine("		 --Inicio Informações Sangria")
        SQL.AppendLine("         Sangria.Cd_Sangria,")
        SQL.AppendLine("         Sangria.No_Identificacao,")
        SQL.AppendLine("		 --Fim Informações Sangria")
        SQL.AppendLine("		 Sangria.Vl_Sangria As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("		 0 As Vl_RecebimentoTEF,")
        SQL.AppendLine("		 Sangria.Vl_Sangria As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Sangria ON Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        SQL.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 2")
        ' The 998 check has the same meaning as in the summary batch. Here @CdTipoRecebimento
        ' narrows the rows by the sangria's own receipt type.
        SQL.AppendLine("		 And (998 = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        SQL.AppendLine("		 And (Sangria.Cd_TipoRecebimento = @CdTipoRecebimento Or 0 = @CdTipoRecebimento)")

        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN3")
        ' In mode 1, each type 5 receipt gets its own 'DINHEIRO' row. The GROUP BY on
        ' No_Recebimento below keeps these rows separate.
        SQL.AppendLine("SELECT   'A' As Ds_Orgem,")
        SQL.AppendLine("         'DINHEIRO' As Nm_GrupoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("		 Recebimento.No_Recebimento,")
        SQL.AppendLine("		 --Inicio Informações do Recebimento")
        SQL.AppendLine("         NULL As Cd_Cmc7Rec,")
        SQL.AppendLine("         NULL As Cd_BancoRec,")
        SQL.AppendLine("         NULL As Cd_AgenciaRec,")
        SQL.AppendLine("         NULL As Cd_ContaRec,")
        SQL.AppendLine("         NULL As Nm_IdDocumentoRec,")
        SQL.AppendLine("		 --Fim Informações do Recebimento")
        SQL.AppendLine("		 --Inicio Informações Transacao TEF")
        SQL.AppendLine("         NULL As No_TransacaoTEF,")
        SQL.AppendLine("         NULL As No_Transacao,")
        SQL.AppendLine("         NULL As No_TransacaoCancelada,")
        SQL.AppendLine("         NULL As Hr_TransacaoHost,")
        SQL.AppendLine("		 NULL As Nm_Rede,")
        SQL.AppendLine("		 NULL As No_Autorizacao,")
        SQL.AppendLine("		 NULL As No_BinCartao,")
        SQL.AppendLine("		 --Fim Informações Transacao TEF")
        SQL.AppendLine("		 --Inicio Informações Sangria")
        SQL.AppendLine("         NULL As Cd_Sangria,")
        SQL.AppendLine("         NULL As No_Identificacao,")
        SQL.AppendLine("		 --Fim Informações Sangria")
        ' The summary's surplus/shortfall is added only on the lowest type 5 receipt, so the rows
        ' add up to the summary, e.g. 300.00 + 5.00 - 2.00 = 303.00.
        SQL.AppendLine("		 IsNull(SUM(Recebimento.Vl_Recebimento),0) + Case When Recebimento.No_Recebimento = (Select Min(R.No_Recebimento) From Recebimento R Where R.Cd_PessoaUsuaria = @CdPessoaUsuaria And R.Cd_Caixa = @CdCaixa And R.Cd_TipoRecebimento = 5) Then Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria Else 0 End As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("		 0 As Vl_RecebimentoTEF,")
        ' The total column repeats the non-TEF expression because these rows have no TEF part. For
        ' example, with receipts 120 and 135, a surplus of 5.00 and no shortfall, receipt 120
        ' shows its value plus 5.00 and receipt 135 shows only its own value.
        SQL.AppendLine("		 IsNull(SUM(Recebimento.Vl_Recebimento),0) + Case When Recebimento.No_Recebimento = (Select Min(R.No_Recebimento) From Recebimento R Where R.Cd_PessoaUsuaria = @CdPessoaUsuaria And R.Cd_Caixa = @CdCaixa And R.Cd_TipoRecebimento = 5) Then Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria Else 0 End As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 1")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("		 And (TipoRecebimento.No_TipoPagamento = @NoTipoPagamento Or 0 = @NoTipoPagamento)")
        SQL.AppendLine("		 And (Recebimento.Cd_TipoRecebimento = @CdTipoRecebimento Or 0 = @CdTipoRecebimento)")
        SQL.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        ' Grouping by No_Recebimento makes the SUM add the rows of a single receipt. The Caixa
        ' columns are included only so they can be used outside an aggregate.
        SQL.AppendLine("		 Recebimento.No_Recebimento,")
        SQL.AppendLine("         Caixa.Vl_SobraSangria,")
        SQL.AppendLine("		 Caixa.Vl_FaltaSangria")

        SQL.AppendLine("")
        ' The total sums only the value columns; this table has no count column. Because it reads
        ' the rows already inserted, it must run after all the detail inserts.
        SQL.AppendLine("INSERT INTO #RecebimentoCaixaN3")
        SQL.AppendLine("SELECT   'Z' As Ds_Orgem,")
        SQL.AppendLine("	     'TOTAL' As Nm_GrupoRecebimento,")
        SQL.AppendLine("	     ''As Nm_TipoRecebimento,")
        SQL.AppendLine("	     0 As No_Recebimento,")
        SQL.AppendLine("	     NULL As Cd_Cmc7Rec,")
        SQL.AppendLine("	     NULL As Cd_BancoRec,")
        SQL.AppendLine("	     NULL As Cd_AgenciaRec,")
        SQL.AppendLine("	     NULL As Cd_ContaRec,")
        SQL.AppendLine("	     NULL As Nm_IdDocumentoRec,")
        SQL.AppendLine("	     NULL As No_TransacaoTEF,")
        SQL.AppendLine("	     NULL As No_Transacao,")
        SQL.AppendLine("	     NULL As No_TransacaoCancelada,")
        SQL.AppendLine("	     NULL As Hr_TransacaoHost,")
        SQL.AppendLine("	     NULL As Nm_Rede,")
        SQL.AppendLine("	     NULL As No_Autorizacao,")
        SQL.AppendLine("	     NULL As No_BinCartao,")
        SQL.AppendLine("	     NULL As Cd_Sangria,")
        SQL.AppendLine("	     NULL As No_Identificacao,")
        SQL.AppendLine("	     Sum(Vl_RecebimentoNaoTEF) As Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("	     Sum(Vl_RecebimentoTEF) As Vl_RecebimentoTEF,")
        SQL.AppendLine("	     Sum(Vl_TotalRecebimento) As Vl_TotalRecebimento")
        SQL.AppendLine("FROM     #RecebimentoCaixaN3")

        SQL.AppendLine("")
        SQL.AppendLine("SELECT   Nm_GrupoRecebimento,")
        SQL.AppendLine("	     Nm_TipoRecebimento,")
        SQL.AppendLine("	     No_Recebimento,")
        SQL.AppendLine("	     Cd_Cmc7Rec,")
        SQL.AppendLine("	     Cd_BancoRec,")
        SQL.AppendLine("	     Cd_AgenciaRec,")
        SQL.AppendLine("	     Cd_ContaRec,")
        SQL.AppendLine("	     Nm_IdDocumentoRec,")
        SQL.AppendLine("	     No_TransacaoTEF,")
        SQL.AppendLine("	     No_Transacao,")
        SQL.AppendLine("	     No_TransacaoCancelada,")
        SQL.AppendLine("	     Hr_TransacaoHost,")
        SQL.AppendLine("	     Nm_Rede,")
        SQL.AppendLine("	     No_Autorizacao,")
        SQL.AppendLine("	     No_BinCartao,")
        SQL.AppendLine("	     Cd_Sangria,")
        SQL.AppendLine("	     No_Identificacao,")
        SQL.AppendLine("	     Vl_RecebimentoNaoTEF,")
        SQL.AppendLine("	     Vl_RecebimentoTEF,")
        SQL.AppendLine("	     Vl_TotalRecebimento")
        SQL.AppendLine("FROM     #RecebimentoCaixaN3")
        ' No_Recebimento is the last sort key, so rows with equal group and type names are listed
        ' in receipt-number order.
        SQL.AppendLine("ORDER BY Ds_Orgem,")
        SQL.AppendLine("         Nm_GrupoRecebimento,")
        SQL.AppendLine("		 Nm_TipoRecebimento,")
        SQL.AppendLine("		 No_Recebimento")

        SQL.AppendLine("")
        SQL.AppendLine("if object_id('tempdb..#RecebimentoCaixaN3') is not null")
        SQL.AppendLine("   drop table #RecebimentoCaixaN3")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarValorTotalDeAbastecimentoPendenteSQL() As String

        Dim SQL As New StringBuilder

        ' IsNull around the Sum makes a till with no matching rows return 0 instead of NULL, so
        ' the caller always reads one numeric value.
        SQL.AppendLine("Select IsNull(Sum(Abastecimento.Vl_Total),0) As Vl_Total")
        SQL.AppendLine("From   Abastecimento")
        SQL.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Abastecimento.Cd_Caixa =@CdCaixa")
        ' Treating NULL flags as 0 means rows whose flags were never set still count toward the
        ' total.
        SQL.AppendLine("       And IsNull(Abastecimento.Ic_Baixado,0) = 0")
        SQL.AppendLine("       And IsNull(Abastecimento.Ic_Afericao,0) = 0")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Chooses the query in VB from the till's calculation mode and the receipt type, and returns
    ''' one value, Vl_Recebimento. For example, mode 2 with type 5 sums sangrias, while mode 1 with
    ''' type 5, or mode 2 with type 4, sums receipts.
    ''' </summary>
    Friend Overloads Shared Function _obterValorRecebimentoSQL(ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal CdTipoRecebimento As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        ' In mode 2, type 5 is answered from the Sangria table, limited to sangria type 3, instead
        ' of from Recebimento. This matches the reports above, which in mode 2 list sangrias in
        ' place of the type 5 receipts.
        If NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 AndAlso CdTipoRecebimento = 5 Then
            SQL.AppendLine("SELECT   IsNull(Sum(Vl_Sangria),0) As Vl_Recebimento")
            SQL.AppendLine("FROM     Sangria")
            SQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Cd_Caixa = @CdCaixa")
            ' This branch does not reference @CdTipoRecebimento; only @CdPessoaUsuaria and
            ' @CdCaixa need values. IsNull returns 0 when the till has no matching sangria.
            SQL.AppendLine("         And Cd_TipoSangria = 3")
        Else
            ' For every other combination the value is the sum of the till's receipts of the
            ' requested type, or 0 when there are none. In this branch the caller must also bind
            ' @CdTipoRecebimento.
            SQL.AppendLine("SELECT   IsNull(Sum(Recebimento.Vl_Recebimento),0) As Vl_Recebimento")
            SQL.AppendLine("FROM     Recebimento")
            SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = @CdTipoRecebimento")
        End If

        Return SQL.ToString

    End Function

#End Region

End Class
