' Produces the T-SQL text for a series of database upgrade steps. Each Friend Shared function
' takes no arguments, appends fixed statements line by line to a StringBuilder and returns the
' joined text; none of them opens a connection or runs anything. Most statements sit behind IF
' EXISTS / IF NOT EXISTS checks against INFORMATION_SCHEMA, SYS.SYSINDEXES or the target rows, so
' a second run skips them. Some UPDATE and every ALTER TABLE ... ADD FOREIGN KEY statement have no
' such check. Later steps depend on objects made by earlier ones: Parte6 seeds a counter named
' after a column created in Parte5, and 1633 Parte2 updates columns that 1633 Parte1 adds.
Imports BriviLio.Valor.Comum
Imports System.Text
Imports BriviLio.ValorNFe.MVC.Comum.Constantes
Imports BriviLio.Valor.Entidades

Partial Class ParametroDALSQL

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.22 do sistema, parte 4.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4SQL() As String
        ' AppendLine ends every fragment with a newline, so keywords on consecutive lines never
        ' run together, and the empty AppendLine calls only add blank lines between statements.
        ' The step has three independent pieces: a report flag update, a guarded report
        ' registration for user 1, and a TEF terminal flag update.
        Dim comandoSQL = New StringBuilder

        ' This has no WHERE on Cd_PessoaUsuaria, so reports 267, 268, 271 and 272 are changed for
        ' every user row. It has no existence guard, but setting the same constant again leaves
        ' the table unchanged, so repeated runs give the same result.
        comandoSQL.AppendLine("Update Relatorio")
        comandoSQL.AppendLine("Set    No_ExecutarAntesChamadaRelatorio = 256")
        comandoSQL.AppendLine("WHERE  Cd_Relatorio in (267,268,271,272)")
        comandoSQL.AppendLine("")
        ' In T-SQL an IF without BEGIN/END controls only the next statement, so this check guards
        ' just the INSERT below. The check and the VALUES row both hard-code Cd_PessoaUsuaria = 1,
        ' so no other user gets report 301.
        comandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 301)")
        comandoSQL.AppendLine("INSERT INTO Relatorio")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        comandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        comandoSQL.AppendLine("           ,Ds_Agrupamento")
        comandoSQL.AppendLine("           ,Ds_Aplicacao")
        comandoSQL.AppendLine("           ,Ic_Ativo")
        comandoSQL.AppendLine("           ,Ic_Sincronizado")
        comandoSQL.AppendLine("           ,No_Atualizacao")
        comandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        comandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        comandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        comandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        comandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        comandoSQL.AppendLine("     VALUES")
        ' Values map by position to the 16 columns listed above. Cd_PessoaUsuaria=1,
        ' Cd_Relatorio=301, Cd_FiltroRelatorio=1, then file name, grouping '-', description,
        ' Ic_Ativo=1, Ic_Sincronizado=0, No_Atualizacao=NULL, then four zeros for
        ' No_BDFezAtualizacao through Ic_ExigirSincronizacao. Ds_CamposFiltrosObrigatorio is
        ' 'DtInicial,DtFinal'. Adding or reordering a column means changing both lists together.
        comandoSQL.AppendLine("           (1,301,1,'RelAcumuloBeblue03.rpt','-','Analisar acumulos de cashback Beblu',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        comandoSQL.AppendLine("")
        ' The guard matches on user, report and the exact Ds_LocalRelatorio text. If the location
        ' string in the VALUES row is edited but this literal is not, each run inserts another
        ' row.
        comandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 301 And Ds_LocalRelatorio ='Transacao Beblue')")
        comandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        comandoSQL.AppendLine("           ,Ds_Relatorio")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        comandoSQL.AppendLine("VALUES")
        comandoSQL.AppendLine("           (1,301,'Transacao Beblue','1000 CPF com maiores acúmulos Beblue com relatório detalhando por operador',1,1)")
        comandoSQL.AppendLine("")
        ' The condition tests ParametroRecebimentoTEF, but the UPDATE targets ParametroTerminalTEF
        ' with no WHERE. When the first table has at least one row, every terminal row gets
        ' Ic_PermitidoPreAbastecimento = 1. When it is empty, nothing changes.
        comandoSQL.AppendLine("If Exists(Select * From ParametroRecebimentoTEF)")
        comandoSQL.AppendLine("UpDate ParametroTerminalTEF")
        comandoSQL.AppendLine("Set Ic_PermitidoPreAbastecimento = 1")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.22 do sistema, parte 5.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5SQL() As String
        ' This builds two RFID-related tables, their primary keys, their indexes, and then three
        ' foreign keys. The tables and keys must be created before the foreign keys that reference
        ' them.
        Dim comandoSQL = New StringBuilder()

        ' INFORMATION_SCHEMA.COLUMNS returns a row for each column of any table with this name in
        ' any schema. So the table counts as present as soon as any column exists, whatever its
        ' schema or shape. An existing table with different columns is left untouched.
        comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'MapeamentoIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE TABLE MapeamentoIdentificacaoRFIDAutomacao(")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        comandoSQL.AppendLine("	Cd_AutomacaoBomba    int  NOT NULL ,")
        ' Ds_IdentificadorCartao is varchar(16) here and in TarefaIdentificacaoRFIDAutomacao. The
        ' foreign keys at the end pair it with CartaoRfId.Ds_IdentificadorCartao, so the
        ' referenced column must have a compatible type for those ALTERs to succeed.
        comandoSQL.AppendLine("	Ds_IdentificadorCartao varchar(16)  NOT NULL ,")
        comandoSQL.AppendLine("	No_PosicaoRegistro   integer  NOT NULL )")
        comandoSQL.AppendLine("")
        ' Unlike the table check, the primary key check is limited to schema dbo. A table of the
        ' same name in another schema would make the CREATE TABLE above skip, yet this check could
        ' still add a key to the dbo table.
        comandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comandoSQL.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'MapeamentoIdentificacaoRFIDAutomacao'")
        comandoSQL.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        comandoSQL.AppendLine("BEGIN")
        comandoSQL.AppendLine("    ALTER TABLE MapeamentoIdentificacaoRFIDAutomacao")
        ' With this composite key, a card identifier can appear only once for a given user and
        ' pump automation. Inserting the same triple twice fails.
        comandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_AutomacaoBomba ASC,Ds_IdentificadorCartao ASC)")
        comandoSQL.AppendLine("End")
        comandoSQL.AppendLine("")
        ' SYS.SYSINDEXES is searched by index name only, not by table. An index with this name on
        ' any other table also causes the CREATE INDEX to be skipped.
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1MapeamentoIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE INDEX XIF1MapeamentoIdentificacaoRFIDAutomacao ON MapeamentoIdentificacaoRFIDAutomacao( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comandoSQL.AppendLine("	Ds_IdentificadorCartao  ASC)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2MapeamentoIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE INDEX XIF2MapeamentoIdentificacaoRFIDAutomacao ON MapeamentoIdentificacaoRFIDAutomacao( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comandoSQL.AppendLine("	Cd_AutomacaoBomba     ASC)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'TarefaIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE TABLE TarefaIdentificacaoRFIDAutomacao( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        comandoSQL.AppendLine("	Cd_AutomacaoBomba    int  NOT NULL ,")
        ' No_TarefaIdentificacaoRFIDAutomacao is the third key column. Its name matches the
        ' Nm_Atributo that Parte6 seeds in SequenciadorGeral.
        comandoSQL.AppendLine("	No_TarefaIdentificacaoRFIDAutomacao Bigint NOT NULL ,")
        comandoSQL.AppendLine("	Ds_IdentificadorCartao varchar(16)  NOT NULL ,")
        comandoSQL.AppendLine("	No_Tarefa            integer  NOT NULL ,")
        ' Ic_Concluido is NOT NULL with no default. Every insert into this table must supply it
        ' explicitly.
        comandoSQL.AppendLine("	Ic_Concluido         bit  NOT NULL )")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comandoSQL.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'TarefaIdentificacaoRFIDAutomacao'")
        comandoSQL.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        comandoSQL.AppendLine("BEGIN")
        comandoSQL.AppendLine("    ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        ' The key makes each task number unique only within a user and pump automation pair. The
        ' same No_TarefaIdentificacaoRFIDAutomacao may repeat under a different Cd_AutomacaoBomba.
        comandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_AutomacaoBomba ASC,No_TarefaIdentificacaoRFIDAutomacao ASC)")
        comandoSQL.AppendLine("End")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1TarefaIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE INDEX XIF1TarefaIdentificacaoRFIDAutomacao ON TarefaIdentificacaoRFIDAutomacao( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comandoSQL.AppendLine("	Cd_AutomacaoBomba     ASC)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2TarefaIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("CREATE INDEX XIF2TarefaIdentificacaoRFIDAutomacao ON TarefaIdentificacaoRFIDAutomacao( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comandoSQL.AppendLine("	Ds_IdentificadorCartao  ASC)")
        comandoSQL.AppendLine("")
        ' The foreign key statements have no guard. Each run adds another unnamed constraint with
        ' a system-generated name. With the default check, the ALTER also fails if an existing row
        ' has no matching (Cd_PessoaUsuaria, Ds_IdentificadorCartao) in CartaoRfId.
        comandoSQL.AppendLine("ALTER TABLE MapeamentoIdentificacaoRFIDAutomacao")
        comandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificadorCartao) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        ' The target pair (Cd_PessoaUsuaria, Cd_AutomacaoBomba) must be a primary or unique key of
        ' AutomacaoBomba, or SQL Server rejects the constraint. The mapping table gets no matching
        ' reference to AutomacaoBomba; only the task table is tied to it.
        comandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_AutomacaoBomba) REFERENCES AutomacaoBomba(Cd_PessoaUsuaria,Cd_AutomacaoBomba)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("ALTER TABLE TarefaIdentificacaoRFIDAutomacao")
        comandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificadorCartao) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.22 do sistema, parte 6.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6SQL() As String
        ' This seeds one SequenciadorGeral row for the task number column created in Parte5. The
        ' guard on Nm_Atributo keeps a rerun from adding a second counter row or resetting an
        ' existing one.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao')")
        comandoSQL.AppendLine("INSERT INTO SequenciadorGeral")
        comandoSQL.AppendLine("           (Nm_Atributo")
        comandoSQL.AppendLine("           ,No_Sequencial")
        comandoSQL.AppendLine("           ,Ic_Sincronizado")
        comandoSQL.AppendLine("           ,No_Atualizacao")
        comandoSQL.AppendLine("           ,No_BDFezAtualizacao)")
        comandoSQL.AppendLine("     VALUES")
        comandoSQL.AppendLine("           ('No_TarefaIdentificacaoRFIDAutomacao'")
        ' No_Sequencial starts at 1. Ic_Sincronizado, No_Atualizacao and No_BDFezAtualizacao all
        ' start at 0, in the same column order as the list above.
        comandoSQL.AppendLine("           ,1")
        comandoSQL.AppendLine("           ,0")
        comandoSQL.AppendLine("           ,0")
        comandoSQL.AppendLine("           ,0)")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.22 do sistema, parte 7.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7SQL() As String
        ' This adds one covering index. A query filtering Abastecimento on Cd_PessoaUsuaria and
        ' Dt_Termino can read Qt_Litros, Cd_Bico and No_SequenciaDeEncerrante from the index leaf
        ' without a lookup into the base table.
        Dim comandoSQL = New StringBuilder()

        ' As elsewhere, the name check is global in SYS.SYSINDEXES. Renaming the index here
        ' without changing this literal would let reruns try to create it again and fail.
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'Abastecimento_22')")
        comandoSQL.AppendLine("CREATE NONCLUSTERED INDEX Abastecimento_22")
        comandoSQL.AppendLine("On Abastecimento (Cd_PessoaUsuaria,Dt_Termino)")
        comandoSQL.AppendLine("INCLUDE(Qt_Litros, Cd_Bico, No_SequenciaDeEncerrante)")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.22 do sistema, parte 8.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8SQL() As String
        ' This creates a parent table of progress events and a child table of errors, keyed by
        ' (Cd_PessoaUsuaria, No_Sequencia). Both tables are then tied together and to
        ' EmpresaUsuaria.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'AndamentoFechamentoDiario')")
        comandoSQL.AppendLine("CREATE TABLE AndamentoFechamentoDiario")
        comandoSQL.AppendLine("( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        comandoSQL.AppendLine("	No_Sequencia         integer  NOT NULL ,")
        ' Ds_Evento is NOT NULL and capped at 200 characters. Inserting longer text fails unless
        ' the caller trims it.
        comandoSQL.AppendLine("	Ds_Evento            varchar(200)  NOT NULL ")
        comandoSQL.AppendLine(")")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comandoSQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'AndamentoFechamentoDiario'")
        comandoSQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        comandoSQL.AppendLine("BEGIN")
        comandoSQL.AppendLine("    ALTER TABLE AndamentoFechamentoDiario")
        ' This primary key must exist before the foreign key from ErroAndamentoFechamentoDiario
        ' near the end. SQL Server only accepts a reference to columns covered by a primary or
        ' unique key, so moving that ALTER above this block would make it fail on a fresh
        ' database.
        comandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_Sequencia ASC)")
        comandoSQL.AppendLine("End")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1AndamentoFechamentoDiario')")
        comandoSQL.AppendLine("CREATE INDEX XIF1AndamentoFechamentoDiario ON AndamentoFechamentoDiario")
        comandoSQL.AppendLine("( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC")
        comandoSQL.AppendLine(")")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ErroAndamentoFechamentoDiario')")
        comandoSQL.AppendLine("CREATE TABLE ErroAndamentoFechamentoDiario")
        comandoSQL.AppendLine("( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        comandoSQL.AppendLine("	No_Sequencia         integer  NOT NULL ,")
        comandoSQL.AppendLine("	No_Erro              integer  NOT NULL ,")
        ' Ds_Erro is the only nullable column in either table, so an error row can be stored with
        ' a number but no text.
        comandoSQL.AppendLine("	Ds_Erro              varchar(1024)  NULL ")
        comandoSQL.AppendLine(")")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comandoSQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ErroAndamentoFechamentoDiario'")
        comandoSQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        comandoSQL.AppendLine("BEGIN")
        comandoSQL.AppendLine("    ALTER TABLE ErroAndamentoFechamentoDiario")
        ' No_Erro is the third key part. Several errors can hang off one progress event, for
        ' example (1, 5, 1) and (1, 5, 2) for user 1, event 5.
        comandoSQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_Sequencia ASC,No_Erro ASC)")
        comandoSQL.AppendLine("End")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1ErroAndamentoFechamentoDiario')")
        comandoSQL.AppendLine("CREATE INDEX XIF1ErroAndamentoFechamentoDiario ON ErroAndamentoFechamentoDiario")
        comandoSQL.AppendLine("( ")
        comandoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comandoSQL.AppendLine("	No_Sequencia          ASC")
        comandoSQL.AppendLine(")")
        comandoSQL.AppendLine("")
        ' Neither foreign key has a guard. A rerun attaches duplicate unnamed constraints rather
        ' than skipping.
        comandoSQL.AppendLine("ALTER TABLE AndamentoFechamentoDiario")
        comandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        comandoSQL.AppendLine("	")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("ALTER TABLE ErroAndamentoFechamentoDiario")
        comandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_Sequencia) REFERENCES AndamentoFechamentoDiario(Cd_PessoaUsuaria,No_Sequencia)")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.24 do sistema, parte 1.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1SQL() As String
        ' This moves stale TEF transactions from No_AndamentoTransacaoTEF 2 to 22.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("UpDate TransacaoTEF")
        comandoSQL.AppendLine("Set    No_AndamentoTransacaoTEF = 22")
        comandoSQL.AppendLine("Where  No_AndamentoTransacaoTEF = 2")
        ' DATEDIFF(DAY) counts calendar-day boundaries crossed, not elapsed 24-hour periods. A
        ' transaction dated the 1st, run on the 4th, gives 3 and is updated; run on the 3rd it
        ' gives 2 and stays at 2. ABS also catches dates after the current server date by more
        ' than two days.
        comandoSQL.AppendLine("       AND ABS(DATEDIFF(DAY ,Hr_TransacaoLocal,GetDate())) > 2")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.26 do sistema, parte 1.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1SQL() As String
        ' The first statement repeats the 1.6.24 TEF update exactly. The second grants four
        ' permission flags to users.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("UpDate TransacaoTEF")
        comandoSQL.AppendLine("Set    No_AndamentoTransacaoTEF = 22")
        comandoSQL.AppendLine("Where  No_AndamentoTransacaoTEF = 2")
        comandoSQL.AppendLine("       AND ABS(DATEDIFF(DAY ,Hr_TransacaoLocal,GetDate())) > 2")
        comandoSQL.AppendLine("")
        ' There is no WHERE clause, so every row in Usuario gets all four FlMNotaSaida flags set
        ' to the string '1'. Values that were deliberately lower are overwritten on each run.
        comandoSQL.AppendLine("UpDate Usuario")
        comandoSQL.AppendLine("Set    FlMNotaSaida_A = '1'")
        comandoSQL.AppendLine("      ,FlMNotaSaida_I = '1'")
        comandoSQL.AppendLine("      ,FlMNotaSaida_C = '1'")
        comandoSQL.AppendLine("      ,FlMNotaSaida_E = '1'")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.27 do sistema, parte 1.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1SQL() As String
        ' This registers reports 302, 303 and 304 and their display entries for each company in
        ' EmpresaUsuaria, instead of only for user 1 as in 1.6.22 Parte4.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("DECLARE @Cd_PessoaUsuaria int")
        comandoSQL.AppendLine("-- Cursor para percorrer os registros")
        comandoSQL.AppendLine("DECLARE cursor1 CURSOR FOR")
        comandoSQL.AppendLine("SELECT Cd_PessoaUsuaria FROM EmpresaUsuaria ")
        comandoSQL.AppendLine("--Abrindo Cursor")
        comandoSQL.AppendLine("OPEN cursor1")
        comandoSQL.AppendLine("-- Lendo a próxima linha	")
        ' The priming FETCH loads the first company before the loop. If EmpresaUsuaria is empty,
        ' @@FETCH_STATUS is nonzero at once and the body never runs, so nothing is inserted.
        comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
        comandoSQL.AppendLine("-- Percorrendo linhas do cursor (enquanto houverem)")
        comandoSQL.AppendLine("WHILE @@FETCH_STATUS = 0")
        comandoSQL.AppendLine("BEGIN")
        comandoSQL.AppendLine("")
        ' Each INSERT keeps its own IF NOT EXISTS check for the current @Cd_PessoaUsuaria. A
        ' company that already has some of the three reports only receives the missing ones.
        comandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 302)")
        comandoSQL.AppendLine("INSERT INTO Relatorio")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        comandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        comandoSQL.AppendLine("           ,Ds_Agrupamento")
        comandoSQL.AppendLine("           ,Ds_Aplicacao")
        comandoSQL.AppendLine("           ,Ic_Ativo")
        comandoSQL.AppendLine("           ,Ic_Sincronizado")
        comandoSQL.AppendLine("           ,No_Atualizacao")
        comandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        comandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        comandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        comandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        comandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        comandoSQL.AppendLine("     VALUES")
        ' Unlike report 301, Ds_Aplicacao is NULL here. The other columns follow the same
        ' positional layout, including 'DtInicial,DtFinal' as required filter fields.
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,302,1,'RelVendaFidelidade01.rpt','-',NULL,1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        comandoSQL.AppendLine("")
        ' All three display entries share Ds_LocalRelatorio 'Venda com desconto'. The guard keys
        ' on report number as well as location text, so each report gets its own row.
        comandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_Relatorio = 302 And Ds_LocalRelatorio ='Venda com desconto')")
        comandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        comandoSQL.AppendLine("           ,Ds_Relatorio")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        comandoSQL.AppendLine("VALUES")
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,302,'Venda com desconto','Venda fidelidade, 500 CPF com maior quantidade de transações com relatório detalhado por operador',1,1)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 303)")
        comandoSQL.AppendLine("INSERT INTO Relatorio")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        comandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        comandoSQL.AppendLine("           ,Ds_Agrupamento")
        comandoSQL.AppendLine("           ,Ds_Aplicacao")
        comandoSQL.AppendLine("           ,Ic_Ativo")
        comandoSQL.AppendLine("           ,Ic_Sincronizado")
        comandoSQL.AppendLine("           ,No_Atualizacao")
        comandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        comandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        comandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        comandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        comandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        comandoSQL.AppendLine("     VALUES")
        ' Same layout as report 302, differing only in report number and file name.
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,303,1,'RelVendaFidelidade02.rpt','-',NULL,1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_Relatorio = 303 And Ds_LocalRelatorio ='Venda com desconto')")
        comandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        comandoSQL.AppendLine("           ,Ds_Relatorio")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        comandoSQL.AppendLine("VALUES")
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,303,'Venda com desconto','Venda fidelidade totalizada por CPF',1,1)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 304)")
        comandoSQL.AppendLine("INSERT INTO Relatorio")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        comandoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        comandoSQL.AppendLine("           ,Ds_Agrupamento")
        comandoSQL.AppendLine("           ,Ds_Aplicacao")
        comandoSQL.AppendLine("           ,Ic_Ativo")
        comandoSQL.AppendLine("           ,Ic_Sincronizado")
        comandoSQL.AppendLine("           ,No_Atualizacao")
        comandoSQL.AppendLine("           ,No_BDFezAtualizacao")
        comandoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        comandoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        comandoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        comandoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        comandoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        comandoSQL.AppendLine("     VALUES")
        ' Same layout again, for report 304 with its own file name.
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,304,1,'RelVendaFidelidade03.rpt','-',NULL,1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_Relatorio = 304 And Ds_LocalRelatorio ='Venda com desconto')")
        comandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        comandoSQL.AppendLine("           (Cd_PessoaUsuaria")
        comandoSQL.AppendLine("           ,Cd_Relatorio")
        comandoSQL.AppendLine("           ,Ds_LocalRelatorio")
        comandoSQL.AppendLine("           ,Ds_Relatorio")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        comandoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        comandoSQL.AppendLine("VALUES")
        comandoSQL.AppendLine("           (@Cd_PessoaUsuaria,304,'Venda com desconto','Venda fidelidade totalizada por operador de caixa com relatório detalhado por CPF',1,1)")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("-- Lendo a próxima linha")
        ' This second FETCH advances the cursor inside the loop. Without it @@FETCH_STATUS stays 0
        ' and the loop repeats the same company forever.
        comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
        comandoSQL.AppendLine("END")
        comandoSQL.AppendLine("-- Fechando Cursor para leitura")
        comandoSQL.AppendLine("CLOSE cursor1")
        comandoSQL.AppendLine("-- Finalizado o cursor")
        ' DEALLOCATE frees the name cursor1. Without it, running the script again on the same
        ' connection would fail at DECLARE because the cursor name would still exist.
        comandoSQL.AppendLine("DEALLOCATE cursor1")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.29 do sistema, parte 1.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1SQL() As String
        ' This sets No_ExecutarAntesChamadaRelatorio to 1 for reports 133 and 134 across every
        ' user. Report 133 would then carry 1 for every Cd_PessoaUsuaria that has it.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("Update Relatorio")
        comandoSQL.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 1")
        comandoSQL.AppendLine("WHERE  Cd_Relatorio In (133, 134)")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.33 do sistema, parte 1.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1SQL() As String
        ' This adds two mode columns to ParametroTerminalTEF. Each is guarded by table name plus
        ' column name, so a partially applied run adds only the missing one.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='No_ModoIdentificarFrentista')")
        comandoSQL.AppendLine("Alter Table ParametroTerminalTEF")
        ' The new column is nullable with no default. The ALTER succeeds on a populated table, and
        ' existing rows read NULL until 1633 Parte2 sets a value.
        comandoSQL.AppendLine("Add No_ModoIdentificarFrentista Int NULL")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='No_ModoIdentificarCaixa')")
        comandoSQL.AppendLine("Alter Table ParametroTerminalTEF")
        comandoSQL.AppendLine("Add No_ModoIdentificarCaixa Int NULL")
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2SQL"
    ''' <summary>Gera o comando SQL que permite ao sistema alterar a estrutura do banco, de acordo com as
    '''    mudanças da versão 1.6.33 do sistema, parte 2.</summary>
    ''' <returns>Comando SQL que permita a manutenção a ser executada (String).</returns>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2SQL() As String
        ' Every row of ParametroTerminalTEF gets No_ModoIdentificarFrentista = 3, with no WHERE
        ' and no guard. The column must already exist from 1633 Parte1, otherwise SQL Server
        ' reports an invalid column name. No_ModoIdentificarCaixa is left unchanged.
        Dim comandoSQL = New StringBuilder()

        comandoSQL.AppendLine("UPDATE ParametroTerminalTEF")
        ' Append(3) formats the integer into the text with no quotes. Together with the following
        ' AppendLine("") the returned string is "UPDATE ParametroTerminalTEF", then a newline,
        ' then "SET  No_ModoIdentificarFrentista = 3", then a newline.
        comandoSQL.Append("SET  No_ModoIdentificarFrentista = ").Append(3)
        comandoSQL.AppendLine("")

        Return comandoSQL.ToString()
    End Function
#End Region

End Class
