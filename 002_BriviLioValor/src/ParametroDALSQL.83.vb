' Builds T-SQL scripts that change the database schema and seed reference data, split across
' numbered functions. Each shared function fills a StringBuilder and returns the text, without
' opening any connection. Most statements are guarded by IF EXISTS or IF NOT EXISTS checks against
' INFORMATION_SCHEMA, sys.sysindexes, sys.indexes or the data itself, so a script can run again
' over a database that already has some of its changes. An IF controls only the single statement
' after it, which is why steps with more than one statement are wrapped in BEGIN and END. No GO
' separators are added, so each function returns one batch whose statement order matters: tables
' and primary keys come before the foreign keys and rows that depend on them.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Reconfigures four existing reports, registers report 301 for user 1 along with the place
    ''' where it is shown, and turns on a terminal flag when receiving parameters exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' Applies to every user's copy of reports 267, 268, 271 and 272. There is no guard, but
        ' setting the same value again leaves the rows as they were, so running it again changes
        ' nothing.
        stbComandoSQL.AppendLine("Update Relatorio")
        stbComandoSQL.AppendLine("Set    No_ExecutarAntesChamadaRelatorio = 256")
        stbComandoSQL.AppendLine("WHERE  Cd_Relatorio in (267,268,271,272)")
        stbComandoSQL.AppendLine("")

        ' The guard and the insert both target user 1 only, so no other user gets a row for report
        ' 301 from this statement.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 301)")
        stbComandoSQL.AppendLine("INSERT INTO Relatorio")
        stbComandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,Cd_Relatorio")
        stbComandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        stbComandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        stbComandoSQL.AppendLine("           ,Ds_Agrupamento")
        stbComandoSQL.AppendLine("           ,Ds_Aplicacao")
        stbComandoSQL.AppendLine("           ,Ic_Ativo")
        stbComandoSQL.AppendLine("           ,Ic_Sincronizado")
        stbComandoSQL.AppendLine("           ,No_Atualizacao")
        stbComandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        stbComandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        stbComandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        stbComandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        stbComandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        stbComandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        stbComandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        stbComandoSQL.AppendLine("     VALUES")
        ' The values follow the column list above position by position: user 1, report 301, filter
        ' 1, the .rpt file, grouping '-', the description, active 1, synchronized 0 and
        ' No_Atualizacao NULL. Then come four zeros for the remaining numeric flags, an empty list
        ' of disabled filters, DtInicial and DtFinal as the required filters, and an empty
        ' non-parameter field.
        stbComandoSQL.AppendLine("           (1,301,1,'RelAcumuloBeblue03.rpt','-','Analisar acumulos de cashback Beblu',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        stbComandoSQL.AppendLine("")

        ' The guard matches on user, report and location name, so the same report can still be
        ' listed under a different location.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 301 And Ds_LocalRelatorio ='Transacao Beblue')")
        stbComandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        stbComandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,Cd_Relatorio")
        stbComandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        stbComandoSQL.AppendLine("           ,Ds_Relatorio")
        stbComandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        stbComandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        stbComandoSQL.AppendLine("VALUES")
        stbComandoSQL.AppendLine("           (1,301,'Transacao Beblue','1000 CPF com maiores acúmulos Beblue com relatório detalhando por operador',1,1)")
        stbComandoSQL.AppendLine("")

        ' The condition only checks that ParametroRecebimentoTEF has at least one row. The UPDATE
        ' has no WHERE clause, so when it runs it sets the flag on every row of
        ' ParametroTerminalTEF.
        stbComandoSQL.AppendLine("If Exists(Select * From ParametroRecebimentoTEF)")
        stbComandoSQL.AppendLine("UpDate ParametroTerminalTEF")
        stbComandoSQL.AppendLine("Set Ic_PermitidoPreAbastecimento = 1")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Creates two tables that link RFID cards to pump automation, a mapping table and a task
    ''' table, together with their primary keys, lookup indexes and foreign keys to CartaoRfId and
    ''' AutomacaoBomba.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' The table's existence is tested through INFORMATION_SCHEMA.COLUMNS by name alone, so the
        ' check passes once a table of that name has any column. The varchar(16) card column must
        ' have the same type and length as the CartaoRfId column it references, or SQL Server
        ' rejects the foreign key added at the end.
        stbComandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'MapeamentoIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE TABLE MapeamentoIdentificacaoRFIDAutomacao(")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        stbComandoSQL.AppendLine("	Cd_AutomacaoBomba    int  NOT NULL ,")
        stbComandoSQL.AppendLine("	Ds_IdentificadorCartao varchar(16)  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_PosicaoRegistro   integer  NOT NULL )")
        stbComandoSQL.AppendLine("")

        ' The primary key lets a card appear at most once per user and automation. The check is
        ' limited to the dbo schema, and the key is added without a name, so SQL Server generates
        ' one.
        stbComandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComandoSQL.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'MapeamentoIdentificacaoRFIDAutomacao'")
        stbComandoSQL.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        stbComandoSQL.AppendLine("BEGIN")
        stbComandoSQL.AppendLine("    ALTER TABLE MapeamentoIdentificacaoRFIDAutomacao")
        stbComandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_AutomacaoBomba ASC,Ds_IdentificadorCartao ASC)")
        stbComandoSQL.AppendLine("End")
        stbComandoSQL.AppendLine("")

        ' The index is looked up by name in sys.sysindexes rather than per table. Its columns,
        ' user and card, are the same pair used by the foreign key to CartaoRfId below.
        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1MapeamentoIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF1MapeamentoIdentificacaoRFIDAutomacao ON MapeamentoIdentificacaoRFIDAutomacao( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stbComandoSQL.AppendLine("	Ds_IdentificadorCartao  ASC)")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2MapeamentoIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF2MapeamentoIdentificacaoRFIDAutomacao ON MapeamentoIdentificacaoRFIDAutomacao( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stbComandoSQL.AppendLine("	Cd_AutomacaoBomba     ASC)")
        stbComandoSQL.AppendLine("")

        ' Task rows are keyed by user, automation and a bigint task number, so one card can appear
        ' in many tasks. Ic_Concluido is a required bit, so every insert must supply it.
        stbComandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'TarefaIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE TABLE TarefaIdentificacaoRFIDAutomacao( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        stbComandoSQL.AppendLine("	Cd_AutomacaoBomba    int  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_TarefaIdentificacaoRFIDAutomacao Bigint NOT NULL ,")
        stbComandoSQL.AppendLine("	Ds_IdentificadorCartao varchar(16)  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Tarefa            integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	Ic_Concluido         bit  NOT NULL )")
        stbComandoSQL.AppendLine("")

        ' This is the same primary-key guard as for the mapping table, scoped to the dbo schema.
        stbComandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComandoSQL.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'TarefaIdentificacaoRFIDAutomacao'")
        stbComandoSQL.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        stbComandoSQL.AppendLine("BEGIN")
        stbComandoSQL.AppendLine("    ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        stbComandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_AutomacaoBomba ASC,No_TarefaIdentificacaoRFIDAutomacao ASC)")
        stbComandoSQL.AppendLine("End")
        stbComandoSQL.AppendLine("")

        ' These two indexes match the column pairs of the two foreign keys this table receives
        ' below, one for each referenced table.
        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1TarefaIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF1TarefaIdentificacaoRFIDAutomacao ON TarefaIdentificacaoRFIDAutomacao( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stbComandoSQL.AppendLine("	Cd_AutomacaoBomba     ASC)")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2TarefaIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF2TarefaIdentificacaoRFIDAutomacao ON TarefaIdentificacaoRFIDAutomacao( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stbComandoSQL.AppendLine("	Ds_IdentificadorCartao  ASC)")
        stbComandoSQL.AppendLine("")

        ' SQL Server accepts this foreign key only if CartaoRfId has a primary key or unique
        ' constraint on exactly (Cd_PessoaUsuaria, Ds_IdentificadorCartao).
        stbComandoSQL.AppendLine("ALTER TABLE MapeamentoIdentificacaoRFIDAutomacao")
        stbComandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificadorCartao) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        stbComandoSQL.AppendLine("")

        ' The task table references both the automation and the card, while the mapping table
        ' above references only the card.
        stbComandoSQL.AppendLine("ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        stbComandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_AutomacaoBomba) REFERENCES AutomacaoBomba(Cd_PessoaUsuaria,Cd_AutomacaoBomba)")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        stbComandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificadorCartao) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Seeds a SequenciadorGeral row named after the task-number column that the Parte6 function
    ''' creates, starting No_Sequencial at 1 with the synchronization fields at 0. The name check
    ''' stops a second run from adding a duplicate or touching a counter that already exists.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7SQL() As String
        Dim stbComandoSQL As New StringBuilder
        stbComandoSQL.AppendLine("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao')")
        stbComandoSQL.AppendLine("INSERT INTO SequenciadorGeral")
        stbComandoSQL.AppendLine("           (Nm_Atributo")
        stbComandoSQL.AppendLine("           ,No_Sequencial")
        stbComandoSQL.AppendLine("           ,Ic_Sincronizado")
        stbComandoSQL.AppendLine("           ,No_Atualizacao")
        stbComandoSQL.AppendLine("           ,No_BDFezAtualizacao)")
        stbComandoSQL.AppendLine("     VALUES")
        stbComandoSQL.AppendLine("           ('No_TarefaIdentificacaoRFIDAutomacao'")
        stbComandoSQL.AppendLine("           ,1")
        stbComandoSQL.AppendLine("           ,0")
        stbComandoSQL.AppendLine("           ,0")
        stbComandoSQL.AppendLine("           ,0)")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Adds a covering nonclustered index to Abastecimento.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' The key is user first, then Dt_Termino, so a query filtered by user and a Dt_Termino
        ' range can seek on it. Qt_Litros, Cd_Bico and No_SequenciaDeEncerrante are stored in the
        ' index leaf, so a query that reads only those columns needs no lookup into the table.
        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'Abastecimento_22')")
        stbComandoSQL.AppendLine("CREATE NONCLUSTERED INDEX Abastecimento_22")
        stbComandoSQL.AppendLine("On Abastecimento (Cd_PessoaUsuaria,Dt_Termino)")
        stbComandoSQL.AppendLine("INCLUDE(Qt_Litros, Cd_Bico, No_SequenciaDeEncerrante)")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Creates a daily-closing progress log and an error table for it. Errors belong to a progress
    ''' step, so the parent table and its primary key are built before the child table, and the
    ''' foreign keys come last.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' A progress step is identified by user and No_Sequencia and carries a required
        ' description of up to 200 characters.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'AndamentoFechamentoDiario')")
        stbComandoSQL.AppendLine("CREATE TABLE AndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Sequencia         integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	Ds_Evento            varchar(200)  NOT NULL ")
        stbComandoSQL.AppendLine(")")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComandoSQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'AndamentoFechamentoDiario'")
        stbComandoSQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        stbComandoSQL.AppendLine("BEGIN")
        stbComandoSQL.AppendLine("    ALTER TABLE AndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_Sequencia ASC)")
        stbComandoSQL.AppendLine("End")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1AndamentoFechamentoDiario')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF1AndamentoFechamentoDiario ON AndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC")
        stbComandoSQL.AppendLine(")")
        stbComandoSQL.AppendLine("")

        ' An error row adds No_Erro to the parent's key, so one step can hold several errors.
        ' Ds_Erro may be NULL.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ErroAndamentoFechamentoDiario')")
        stbComandoSQL.AppendLine("CREATE TABLE ErroAndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Sequencia         integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Erro              integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	Ds_Erro              varchar(1024)  NULL ")
        stbComandoSQL.AppendLine(")")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComandoSQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ErroAndamentoFechamentoDiario'")
        stbComandoSQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        stbComandoSQL.AppendLine("BEGIN")
        stbComandoSQL.AppendLine("    ALTER TABLE ErroAndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_Sequencia ASC,No_Erro ASC)")
        stbComandoSQL.AppendLine("End")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1ErroAndamentoFechamentoDiario')")
        stbComandoSQL.AppendLine("CREATE INDEX XIF1ErroAndamentoFechamentoDiario ON ErroAndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("( ")
        stbComandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stbComandoSQL.AppendLine("	No_Sequencia          ASC")
        stbComandoSQL.AppendLine(")")
        stbComandoSQL.AppendLine("")

        ' Ties each progress row to an existing EmpresaUsuaria row. The referenced
        ' Cd_PessoaUsuaria must be that table's primary key or carry a unique constraint, or SQL
        ' Server refuses the key.
        stbComandoSQL.AppendLine("ALTER TABLE AndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        stbComandoSQL.AppendLine("	")
        stbComandoSQL.AppendLine("")

        ' This works only because the primary key on AndamentoFechamentoDiario (Cd_PessoaUsuaria,
        ' No_Sequencia) was added above. For example, error (7, 3, 1) is accepted only if progress
        ' row (7, 3) exists.
        stbComandoSQL.AppendLine("ALTER TABLE ErroAndamentoFechamentoDiario")
        stbComandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_Sequencia) REFERENCES AndamentoFechamentoDiario(Cd_PessoaUsuaria,No_Sequencia)")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Registers report 318 and its display entry for the companies in EmpresaUsuaria, using an
    ''' anti-join so that only companies that lack a row receive one.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' This guard is global: if any company already has report 318, the whole insert is
        ' skipped, even for companies that still lack it.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 318)")
        stbComandoSQL.AppendLine("INSERT INTO Relatorio")
        stbComandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,Cd_Relatorio")
        stbComandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        stbComandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        stbComandoSQL.AppendLine("           ,Ds_Agrupamento")
        stbComandoSQL.AppendLine("           ,Ds_Aplicacao")
        stbComandoSQL.AppendLine("           ,Ic_Ativo")
        stbComandoSQL.AppendLine("           ,Ic_Sincronizado")
        stbComandoSQL.AppendLine("           ,No_Atualizacao")
        stbComandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        stbComandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        stbComandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        stbComandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        stbComandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        stbComandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        stbComandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        ' The SELECT produces one row per company. The LEFT JOIN looks for that company's report
        ' 318, and the IS NULL filter keeps only companies where none was found. For example,
        ' companies 1, 2 and 3 without 318 yield three rows, each with filter 26, grouping
        ' 'Produto', active 1, and DtInicial and DtFinal as required filters.
        stbComandoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        stbComandoSQL.AppendLine("           318,26,'RelKardex09B-PorProdutoEGrupo.rpt','Produto',NULL,1,0,NULL,0,0,0,0,NULL,'DtInicial,DtFinal',NULL")
        stbComandoSQL.AppendLine("FROM       EmpresaUsuaria")
        stbComandoSQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("                    And Cd_Relatorio = 318")
        stbComandoSQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        stbComandoSQL.AppendLine("")

        ' The display entry follows the same pattern: a global guard on report and location name,
        ' then a per-company anti-join on user, report and location. Both Ic_UtilizadoSistema
        ' flags are set to 1.
        stbComandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 318 And Ds_LocalRelatorio ='Margem de contribuicao')")
        stbComandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        stbComandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,Cd_Relatorio")
        stbComandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        stbComandoSQL.AppendLine("           ,Ds_Relatorio")
        stbComandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        stbComandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        stbComandoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        stbComandoSQL.AppendLine("           318,'Margem de contribuicao','Margem de Contribuição,por período de emissão',1,1")
        stbComandoSQL.AppendLine("FROM       EmpresaUsuaria")
        stbComandoSQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("                     And Cd_Relatorio = 318")
        stbComandoSQL.AppendLine("		     And Ds_LocalRelatorio ='Margem de contribuicao'")
        stbComandoSQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Adds a system-value column to payroll events and registers company parameter type 5 with a
    ''' starting value for every company.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1SQL() As String
        Dim stbComandoSQL As New StringBuilder
        ' The column is nullable, so the ALTER succeeds on a populated table without needing a
        ' default, and existing rows read NULL.
        stbComandoSQL.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'EventoFolhaDePagamentoFuncionario' AND COLUMN_NAME = 'Vl_Sistema')")
        stbComandoSQL.AppendLine("ALTER TABLE EventoFolhaDePagamentoFuncionario")
        stbComandoSQL.AppendLine("ADD Vl_Sistema money NULL")
        stbComandoSQL.AppendLine("")

        ' The type is matched by name, not by code 5. The type row is inserted before the
        ' per-company rows of type 5 below.
        stbComandoSQL.AppendLine("IF NOT EXISTS(SELECT * FROM TipoParametroEmpresaUsuaria WHERE  Nm_TipoParametroEmpresaUsuaria = 'NO_DIA_FINAL_DIFERENCA_CAIXA_FOLHA_PAGAMENTO')")
        stbComandoSQL.AppendLine("INSERT INTO TipoParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        stbComandoSQL.AppendLine("     VALUES")
        stbComandoSQL.AppendLine("           (5,")
        stbComandoSQL.AppendLine("            'NO_DIA_FINAL_DIFERENCA_CAIXA_FOLHA_PAGAMENTO')")
        stbComandoSQL.AppendLine("")

        ' Runs only when no company has a type-5 parameter yet. In that case every current
        ' EmpresaUsuaria row gets one, but companies added later are not covered by this
        ' statement.
        stbComandoSQL.AppendLine("IF NOT EXISTS(SELECT * FROM ParametroEmpresaUsuaria WHERE  Cd_TipoParametroEmpresaUsuaria = 5)")
        stbComandoSQL.AppendLine("INSERT INTO ParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,Cd_TipoParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           ,Ds_ValorParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           ,Dt_InicioVigencia")
        stbComandoSQL.AppendLine("           ,Dt_FinalVigencia)")
        stbComandoSQL.AppendLine("SELECT      Cd_PessoaUsuaria")
        stbComandoSQL.AppendLine("           ,5 As Cd_TipoParametroEmpresaUsuaria")
        ' The value is stored as the string '20'. Convert style 103 reads the date literal as
        ' day/month/year whatever the server's language setting, and the NULL end date leaves the
        ' parameter open-ended.
        stbComandoSQL.AppendLine("           ,'20' As Ds_ValorParametroEmpresaUsuaria")
        stbComandoSQL.AppendLine("           ,Convert(Date,'01/01/2021',103) As Dt_InicioVigencia")
        stbComandoSQL.AppendLine("           ,NULL As Dt_FinalVigencia")
        stbComandoSQL.AppendLine("FROM        EmpresaUsuaria")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function
    ''' <summary>
    ''' Creates tax-incidence sources with priorities and a rate table keyed also by source. It then
    ''' copies the existing per-NCM rates in as source 1 and replaces the fixed per-unit fuel values
    ''' for source 2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1SQL() As String
        Dim stbComandoSQL As New StringBuilder

        ' Each source carries an integer No_Prioridade; the three sources seeded below get
        ' priorities equal to their codes.
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='FonteIncidenciaImposto')")
        stbComandoSQL.AppendLine("CREATE TABLE FonteIncidenciaImposto( ")
        stbComandoSQL.AppendLine("	Cd_FonteIncidenciaImposto integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	Nm_FonteIncidenciaImposto varchar(40)  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Prioridade        integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_FonteIncidenciaImposto ASC));")
        stbComandoSQL.AppendLine("")

        ' Adding Cd_FonteIncidenciaImposto to the key lets one state, NCM, Ex and type combination
        ' hold one row per source. The primary key is declared nonclustered, so this statement
        ' creates no clustered index.
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='IncidenciaImposto')")
        stbComandoSQL.AppendLine("CREATE TABLE IncidenciaImposto( ")
        stbComandoSQL.AppendLine("	Cd_UF                int  NOT NULL ,")
        stbComandoSQL.AppendLine("	Cd_NCM               int  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Ex                int  NOT NULL ,")
        stbComandoSQL.AppendLine("	No_Tipo              int  NOT NULL ,")
        stbComandoSQL.AppendLine("	Cd_FonteIncidenciaImposto integer  NOT NULL ,")
        stbComandoSQL.AppendLine("	Tx_AliquotaFederalSeProdutoNacional money  NOT NULL ,")
        stbComandoSQL.AppendLine("	Tx_AliquotaFederalSeProdutoImportado money  NOT NULL ,")
        stbComandoSQL.AppendLine("	Tx_AliquotaEstadual  money  NOT NULL ,")
        stbComandoSQL.AppendLine("	Tx_AliquotaMunicipal money  NOT NULL ,")
        stbComandoSQL.AppendLine("	Vl_FederalSeProdutoNacional money NOT NULL ,")
        stbComandoSQL.AppendLine("	Vl_EstadualSeProdutoNacional money NOT NULL ,")
        stbComandoSQL.AppendLine("	Ic_Sincronizado      bit  NULL ,")
        stbComandoSQL.AppendLine("	 PRIMARY KEY  NONCLUSTERED (Cd_UF ASC,Cd_NCM ASC,No_Ex ASC,No_Tipo ASC,Cd_FonteIncidenciaImposto ASC));")
        stbComandoSQL.AppendLine("")

        ' These guards use sys.indexes instead of the sys.sysindexes view used earlier; both match
        ' by index name only. XIF1 and XIF2 cover the columns of the two foreign keys added next.
        stbComandoSQL.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1IncidenciaImposto')")
        stbComandoSQL.AppendLine("CREATE NONCLUSTERED INDEX XIF1IncidenciaImposto ON IncidenciaImposto(Cd_UF ASC);")
        stbComandoSQL.AppendLine("")
        stbComandoSQL.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2IncidenciaImposto')")
        stbComandoSQL.AppendLine("CREATE NONCLUSTERED INDEX XIF2IncidenciaImposto ON IncidenciaImposto(Cd_FonteIncidenciaImposto  ASC);")
        stbComandoSQL.AppendLine("")
        ' From here on the source foreign key is in force, so the source rows must exist before
        ' any rate row uses codes 1, 2 or 9. That is why FonteIncidenciaImposto is seeded before
        ' the IncidenciaImposto inserts.
        stbComandoSQL.AppendLine("ALTER TABLE IncidenciaImposto")
        stbComandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_UF) REFERENCES UF(Cd_UF);")
        stbComandoSQL.AppendLine("")
        stbComandoSQL.AppendLine("ALTER TABLE IncidenciaImposto")
        stbComandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_FonteIncidenciaImposto) REFERENCES FonteIncidenciaImposto(Cd_FonteIncidenciaImposto);")
        stbComandoSQL.AppendLine("")

        ' Each source is checked and inserted on its own by code, so a partly seeded table is
        ' completed without duplicates.
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  FonteIncidenciaImposto WHERE  Cd_FonteIncidenciaImposto =1)")
        stbComandoSQL.AppendLine("INSERT INTO FonteIncidenciaImposto(Cd_FonteIncidenciaImposto,Nm_FonteIncidenciaImposto,No_Prioridade) VALUES")
        stbComandoSQL.AppendLine("(1,'IBPT',1)")
        stbComandoSQL.AppendLine("")
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  FonteIncidenciaImposto WHERE  Cd_FonteIncidenciaImposto =2)")
        stbComandoSQL.AppendLine("INSERT INTO FonteIncidenciaImposto(Cd_FonteIncidenciaImposto,Nm_FonteIncidenciaImposto,No_Prioridade) VALUES")
        stbComandoSQL.AppendLine("(2,'FECOMBUSTIVEIS',2)")
        stbComandoSQL.AppendLine("")
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  FonteIncidenciaImposto WHERE  Cd_FonteIncidenciaImposto =9)")
        stbComandoSQL.AppendLine("INSERT INTO FonteIncidenciaImposto(Cd_FonteIncidenciaImposto,Nm_FonteIncidenciaImposto,No_Prioridade) VALUES")
        stbComandoSQL.AppendLine("(9,'COMPRAS ESTABELECIMENTO',9);")
        stbComandoSQL.AppendLine("")

        ' Copies the existing rates as source 1 with both per-unit values set to 0. The INSERT has
        ' no column list, so the SELECT must keep the exact twelve-column order of the CREATE
        ' TABLE above, ending with Ic_Sincronizado.
        stbComandoSQL.AppendLine("INSERT INTO IncidenciaImposto")
        stbComandoSQL.AppendLine("SELECT Cd_UF")
        stbComandoSQL.AppendLine("      ,Cd_NCM")
        stbComandoSQL.AppendLine("      ,No_Ex")
        stbComandoSQL.AppendLine("      ,No_Tipo")
        stbComandoSQL.AppendLine("      ,1 As Cd_FonteIncidenciaImposto")
        stbComandoSQL.AppendLine("      ,Tx_AliquotaFederalSeProdutoNacional")
        stbComandoSQL.AppendLine("      ,Tx_AliquotaFederalSeProdutoImportado")
        stbComandoSQL.AppendLine("      ,Tx_AliquotaEstadual")
        stbComandoSQL.AppendLine("      ,Tx_AliquotaMunicipal")
        stbComandoSQL.AppendLine("      ,0 As Vl_FederalSeProdutoNacional")
        stbComandoSQL.AppendLine("      ,0 As Vl_EstadualSeProdutoNacional")
        stbComandoSQL.AppendLine("      ,Ic_Sincronizado")
        stbComandoSQL.AppendLine("FROM   ImpostoIBPT")
        ' The NOT EXISTS ignores the source column, so a state, NCM, Ex and type combination
        ' already present under any source is not copied again. On a later run only combinations
        ' added to the FROM table since then are copied.
        stbComandoSQL.AppendLine("WHERE  NOT EXISTS(SELECT * FROM IncidenciaImposto ")
        stbComandoSQL.AppendLine("                  WHERE IncidenciaImposto.Cd_UF = ImpostoIBPT.Cd_UF ")
        stbComandoSQL.AppendLine("				        AND IncidenciaImposto.Cd_NCM = ImpostoIBPT.Cd_NCM")
        stbComandoSQL.AppendLine("						AND IncidenciaImposto.No_Ex = ImpostoIBPT.No_Ex")
        stbComandoSQL.AppendLine("						AND IncidenciaImposto.No_Tipo = ImpostoIBPT.No_Tipo)")
        stbComandoSQL.AppendLine("")

        ' Removing every source-2 row before the three inserts below means each run leaves source
        ' 2 holding only those fixed rows, replacing any earlier values.
        stbComandoSQL.AppendLine("IF EXISTS (SELECT * FROM  IncidenciaImposto WHERE  Cd_FonteIncidenciaImposto =2)")
        stbComandoSQL.AppendLine("DELETE FROM IncidenciaImposto WHERE Cd_FonteIncidenciaImposto = 2;")
        stbComandoSQL.AppendLine("")

        ' The check tests state, NCM and source 2, so a source-1 row for state 14 and this NCM
        ' does not stop the fuel row from being inserted. The quoted NCM is converted
        ' implicitly to the int column.
        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  IncidenciaImposto WHERE  Cd_UF =14 AND Cd_NCM = '27101259' AND Cd_FonteIncidenciaImposto = 2)")
        ' The column list puts Vl_EstadualSeProdutoNacional before Vl_FederalSeProdutoNacional,
        ' the reverse of the table order, so below 1.8510 becomes the state value and 0.6889 the
        ' federal one. No_Ex is -1, all percentage rates are 0, and the omitted Ic_Sincronizado is
        ' left NULL.
        stbComandoSQL.AppendLine("INSERT INTO IncidenciaImposto (Cd_UF,Cd_NCM,No_Ex,No_Tipo,Cd_FonteIncidenciaImposto,Tx_AliquotaFederalSeProdutoNacional,Tx_AliquotaFederalSeProdutoImportado,Tx_AliquotaEstadual,Tx_AliquotaMunicipal,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) Values")
        ' The trailing -- comment ends at the line break that AppendLine adds, so it does not
        ' swallow the next statement.
        stbComandoSQL.AppendLine("(14,'27101259',-1,0,2,0,0,0,0,1.8510,0.6889) -- Gasolina comum ou aditivada")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  IncidenciaImposto WHERE  Cd_UF =14 AND Cd_NCM = '22071090' AND Cd_FonteIncidenciaImposto = 2)")
        stbComandoSQL.AppendLine("INSERT INTO IncidenciaImposto (Cd_UF,Cd_NCM,No_Ex,No_Tipo,Cd_FonteIncidenciaImposto,Tx_AliquotaFederalSeProdutoNacional,Tx_AliquotaFederalSeProdutoImportado,Tx_AliquotaEstadual,Tx_AliquotaMunicipal,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) Values")
        ' With the same column order, 0.6938 is the state value and 0.2418 the federal value.
        stbComandoSQL.AppendLine("(14,'22071090',-1,0,2,0,0,0,0,0.6938,0.2418) -- Etanol Hidratado")
        stbComandoSQL.AppendLine("")

        stbComandoSQL.AppendLine("IF NOT EXISTS (SELECT * FROM  IncidenciaImposto WHERE  Cd_UF =14 AND Cd_NCM = '27101921' AND Cd_FonteIncidenciaImposto = 2)")
        stbComandoSQL.AppendLine("INSERT INTO IncidenciaImposto (Cd_UF,Cd_NCM,No_Ex,No_Tipo,Cd_FonteIncidenciaImposto,Tx_AliquotaFederalSeProdutoNacional,Tx_AliquotaFederalSeProdutoImportado,Tx_AliquotaEstadual,Tx_AliquotaMunicipal,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) Values")
        ' With the same column order, 0.6682 is the state value and 0.0192 the federal value.
        stbComandoSQL.AppendLine("(14,'27101921',-1,0,2,0,0,0,0,0.6682,0.0192) -- Diesel S10")
        stbComandoSQL.AppendLine("")

        Return stbComandoSQL.ToString
    End Function

End Class
