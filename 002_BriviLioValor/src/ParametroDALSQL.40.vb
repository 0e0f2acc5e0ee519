' Builds, as one T-SQL batch held in a string, a database structure update that registers report
' filter 46, report entries 283 to 290 for user 1, the screen locations where those reports
' appear, and a new label for the locations of report 277. Every INSERT sits under an IF NOT
' EXISTS test on the row's key columns, so running the batch again adds nothing and leaves
' existing rows as they are. The filter row comes before the report that points at it, and the
' report rows come before the location rows that name them, keeping referenced data ahead of the
' rows that use it. The method only assembles and returns the text; the caller must execute it
' against the database.
Partial Friend Class ParametroDALSQL

#Region "Atualizacao do banco de dados"

    ''' <summary>
    ''' Without BEGIN/END, a T-SQL IF governs only the single statement right after it, so each
    ''' guard covers exactly the INSERT that follows. The blank lines only separate blocks for
    ''' reading. The string has no GO separators, so the caller receives it and can send it as one
    ''' batch.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2SQL() As String

        ' AppendLine ends every piece with a line break, so statement keywords from consecutive
        ' calls never run together; T-SQL does not need semicolons between these statements.
        Dim sql As New System.Text.StringBuilder

        ' The test looks only at the key value 46, so an existing row with that code keeps its
        ' current name and description even if they differ from the ones below.
        sql.AppendLine("IF NOT Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 46)")
        sql.AppendLine("INSERT INTO FiltroRelatorio")
        sql.AppendLine("           (Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_FiltroRelatorio")
        sql.AppendLine("           ,Ds_FiltroRelatorio)")
        ' The three values fill the key, the name and the description, in the order of the column
        ' list above; report 285 later uses this code as its filter.
        sql.AppendLine("VALUES (46,'FolhaDePagamentoAnoEMes','Numero da folha de pagamento Ano referente e mês referente')")
        sql.AppendLine("")

        ' Report rows are keyed on the pair of user code and report code, here user 1 and report
        ' 283. The thirteen names in the column list must stay in the same order as the thirteen
        ' values below, because the INSERT matches them by position.
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 283)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Mapped by position: user 1, report 283, filter 3, file RelCartaFrete03.rpt, grouping
        ' '-', no application, active 1, run-before flag 0, both alert and sync flags NULL, the
        ' two account fields disabled, the initial account field required, and no field excluded
        ' from parameters. The field lists are comma-separated names with no spaces.
        sql.AppendLine("	      (1,283,3,'RelCartaFrete03.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 284)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Same as report 283 except for the file name and the last column, which here keeps the
        ' final account field from being passed as a parameter.
        sql.AppendLine("	      (1,284,3,'RelCartaFrete1.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 285)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Report 285 points at filter 46, inserted at the top of this batch. It disables the
        ' payroll number, year and month fields and marks year and month as required; the field
        ' names match the filter's description of payroll number, year and month.
        sql.AppendLine("	      (1,285,46,'RelFolhaDePagamentoFuncionario.rpt','-',NULL,1,0,NULL,NULL,'CdFolhaDePagamento,NoAnoReferencia,NoMesReferencia','NoAnoReferencia,NoMesReferencia',NULL)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 286)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Report 286 uses filter 1, disables no fields (NULL) and requires the two date fields;
        ' its location label below describes it as the synthetic per-register view.
        sql.AppendLine("	      (1,286,1,'TransacaoTEF04.rpt','-',NULL,1,0,NULL,NULL,NULL,'DtInicial,DtFinal',NULL)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 287)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Same field settings as report 284: both account fields disabled, the initial one
        ' required, and the final one not passed as a parameter.
        sql.AppendLine("	      (1,287,3,'RelVendaCartao1.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 288)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Same field settings as report 283, with NULL in the last column so no field is excluded
        ' from parameters.
        sql.AppendLine("	      (1,288,3,'RelVale03.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 289)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Same field settings as reports 284 and 287, for a different report file.
        sql.AppendLine("	      (1,289,3,'RelVale02.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 290)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("VALUES")
        ' Report 290 again follows the pattern of report 284, with the final account field kept
        ' out of the parameters.
        sql.AppendLine("	      (1,290,3,'RelResgateFidelidadeAdministradora03.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")

        ' Location rows are keyed on user, report and location text together, so one report can
        ' appear in several locations, but each combination is inserted only once.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 283 And Ds_LocalRelatorio = 'FaturamentoCartaFreteInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        ' Every location row in this batch sets Ic_UtilizadoSistema01 to 1 and
        ' Ic_UtilizadoSistema05 to 0; the fourth value is the label shown for the report at that
        ' location.
        sql.AppendLine("           (1,283,'FaturamentoCartaFreteInterno','Fatura',1,0)")
        sql.AppendLine("")

        ' Reports 283 and 284 share this location and differ only by report code, so the two rows
        ' can exist side by side.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 284 And Ds_LocalRelatorio = 'FaturamentoCartaFreteInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,284,'FaturamentoCartaFreteInterno','Relação carta frete',1,0)")
        sql.AppendLine("")

        ' The location text must match in the EXISTS test and in the VALUES row; if they differed,
        ' the test would never find the inserted row and every run would add another copy.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 285 And Ds_LocalRelatorio = 'FolhaDePagamentoInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,285,'FolhaDePagamentoInterno','Folha',1,0)")
        sql.AppendLine("")

        ' This location name contains a space, unlike the others, and must be written exactly the
        ' same in the test and in the insert.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 286 And Ds_LocalRelatorio = 'Transacao TEF')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,286,'Transacao TEF','Transacao TEF por caixa - Sintético',1,0)")
        sql.AppendLine("")

        ' Report 287 is the only report placed under this location in this batch.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 287 And Ds_LocalRelatorio = 'FaturamentoCartaoCreditoInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,287,'FaturamentoCartaoCreditoInterno','Cartões',1,0)")
        sql.AppendLine("")

        ' Reports 288 and 289 both go under this location; the report code in the key keeps their
        ' rows apart, and they get different labels.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 288 And Ds_LocalRelatorio = 'FaturamentoValeInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,288,'FaturamentoValeInterno','Fatura',1,0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 289 And Ds_LocalRelatorio = 'FaturamentoValeInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,289,'FaturamentoValeInterno','Vales',1,0)")
        sql.AppendLine("")

        ' Report 290 gets the same 'Fatura' label as reports 283 and 288, but under its own
        ' location text.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 290 And Ds_LocalRelatorio = 'FaturamentoFidelidadeInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,290,'FaturamentoFidelidadeInterno','Fatura',1,0)")
        sql.AppendLine("")

        ' Unlike the inserts, this UPDATE has no guard and runs on every execution. It filters
        ' only on report code 277, so it relabels that report's rows for every user and every
        ' location. Setting a fixed text makes repeated runs harmless, and if no such row exists
        ' it changes zero rows. The new label pairs with the synthetic label given to report 286
        ' above.
        sql.AppendLine("UPDATE LocalRelatorioMostrado")
        sql.AppendLine("SET    Ds_Relatorio = 'Transacao TEF por caixa - Analítico'")
        sql.AppendLine("where  Cd_Relatorio = 277")
        sql.AppendLine("")

        ' The text is built only from literals, with no parameters, so every call returns the same
        ' batch.
        Return sql.ToString
    End Function

#End Region

End Class
