' Builds T-SQL text as strings and returns it for other code to execute; none of these functions
' opens a connection or runs anything. The scripts fall into three groups: trigger definitions
' that queue change records into integration and synchronization tables, catalog queries (object
' lookup, user databases, constraints tied to a table), and structure updates grouped by version.
' The triggers share one numbering scheme: each reads a counter row in SequenciadorGeral, adds a
' per-row offset to build ids, and then advances the counter by the number of rows counted. Each
' function builds its own StringBuilder, so there is no shared state between calls. Only the
' object lookup takes an argument, and the constraint query expects the caller to bind
' @NomeTabela.
Partial Class ParametroDALSQL

#Region "Gerar Scripts"

    ''' <summary>
    ''' Returns the script for an AFTER INSERT/UPDATE trigger on Recebimento that records each
    ''' supply receipt in Integracao and LogIntegracao. Each record has event 'A' and a key of the
    ''' form Cd_PessoaUsuaria;No_Recebimento. For example, user 1 and receipt 25 give '1;25'.
    ''' </summary>
    Friend Shared Function _criarTriggerRecebimentoIntegracaoSQL() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("CREATE TRIGGER TriggerRecebimento_Integracao")
        SQL.AppendLine("          ON Recebimento")
        SQL.AppendLine("          AFTER UPDATE,INSERT")
        SQL.AppendLine("       AS")
        SQL.AppendLine("          DECLARE @QtLinhas int")
        SQL.AppendLine("          BEGIN")
        ' When ParametroIntegracao has no rows, the trigger returns before touching any table, so
        ' the counter is not advanced either.
        SQL.AppendLine("             If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        SQL.AppendLine("                BEGIN")
        SQL.AppendLine("                   Return")
        SQL.AppendLine("                END")
        SQL.AppendLine("")
        ' The count is taken before the inserts and covers every inserted row flagged as supply.
        ' It does not check the login, the Parametro flag or the NOT EXISTS filters below, so the
        ' counter can advance by more than the number of rows actually queued.
        SQL.AppendLine("                SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.Ic_Suprimento,0) = 1)")
        SQL.AppendLine("                ")
        SQL.AppendLine("                INSERT INTO Integracao")
        ' The id is the current counter plus Row_number over the key columns. With No_Sequencial
        ' at 100 and three qualifying rows, the ids are 101, 102 and 103.
        SQL.AppendLine("                SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,No_Recebimento) As Id_Integracao,")
        SQL.AppendLine("                        'A' As Ds_Evento, ")
        SQL.AppendLine("                        'Recebimento' As Nm_Tabela,")
        SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento) As Ds_Chave,")
        SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        SQL.AppendLine("                FROM    Inserted")
        ' Rows changed under the sAtualizacao5 login are never queued. Queuing also needs the
        ' first Parametro row to have a non-zero synchronization flag, with NULL treated as 0.
        SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' A key is skipped if an 'A' record for it is already pending in Integracao or already
        ' present in LogIntegracao, so repeated updates of one receipt queue it at most once.
        SQL.AppendLine("                        And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'A' And B.Nm_Tabela = 'Recebimento' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                ")
        SQL.AppendLine("                        And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Recebimento' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                 ")
        SQL.AppendLine("                        And IsNull(inserted.Ic_Suprimento,0) = 1 ")
        SQL.AppendLine("")
        ' The log insert reads the same counter value as the Integracao insert, because the
        ' counter is only updated afterwards. Matching keys therefore get matching ids in both
        ' tables.
        SQL.AppendLine("                INSERT INTO LogIntegracao")
        SQL.AppendLine("                SELECT  Distinct")
        SQL.AppendLine("                        (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,No_Recebimento) As Id_Integracao,")
        SQL.AppendLine("                        'A' As Ds_Evento, ")
        SQL.AppendLine("                        'Recebimento' As Nm_Tabela,")
        SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento) As Ds_Chave,")
        SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        SQL.AppendLine("                FROM    Inserted")
        SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' Unlike the Integracao insert, this one checks only LogIntegracao for an existing key.
        SQL.AppendLine("                         And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Recebimento' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                 ")
        SQL.AppendLine("                         And IsNull(inserted.Ic_Suprimento,0) = 1 ")
        SQL.AppendLine("")
        SQL.AppendLine("                --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' The counter must be advanced after both inserts. Moving this earlier would shift the ids
        ' read by the inserts and break the match between the two tables.
        SQL.AppendLine("                UPDATE  SequenciadorGeral")
        SQL.AppendLine("                SET     No_Sequencial = No_Sequencial + @QtLinhas")
        SQL.AppendLine("                WHERE   Nm_Atributo = 'Id_Integracao'")
        SQL.AppendLine("                        And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        SQL.AppendLine("             END")
        SQL.AppendLine("")
        SQL.AppendLine("")
        SQL.AppendLine("       ALTER TABLE Recebimento ENABLE TRIGGER TriggerRecebimento_Integracao")
        SQL.AppendLine("")
        SQL.AppendLine("")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the script for an AFTER INSERT/UPDATE trigger on PrecoProduto that queues price
    ''' changes for loyalty synchronization. It uses the same counter-plus-Row_number numbering as
    ''' the Recebimento trigger, with keys of the form Cd_PessoaUsuaria;Cd_Produto. It has no early
    ''' exit on an empty parameter table and no supply filter.
    ''' </summary>
    Friend Shared Function _criarTriggerPrecoFidelidadeSQL() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("CREATE TRIGGER TriggerPrecoFidelidade_AI")
        SQL.AppendLine("   ON  PrecoProduto")
        SQL.AppendLine("   AFTER UPDATE,INSERT")
        SQL.AppendLine("AS")
        SQL.AppendLine("   DECLARE @QtLinhas int")
        SQL.AppendLine("   BEGIN")
        ' Counts every inserted row. Rows later skipped because their key is already pending still
        ' advance the counter, which leaves gaps in the numbering. For example, with the counter
        ' at 40 and two rows, one of them already pending, one record gets id 41 or 42 and the
        ' counter ends at 42.
        SQL.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM inserted)")
        SQL.AppendLine("      BEGIN")
        SQL.AppendLine("         INSERT INTO SincronizacaoAdministradoraFidelidade (Id_SincronizacaoAdministradoraFidelidade,Nm_Tabela,Ds_Chave,Hr_Sincronizacao)")
        SQL.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_SincronizacaoAdministradoraFidelidade') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_Produto) As Id_SincronizacaoAdministradoraFidelidade,")
        SQL.AppendLine("                 'PrecoProduto' As Nm_Tabela,")
        SQL.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Produto) As Ds_Chave,")
        SQL.AppendLine("                 GETDATE() As Hr_Sincronizacao")
        SQL.AppendLine("         FROM    Inserted")
        ' Queuing is gated by the login check and by the loyalty synchronization flag in the first
        ' Parametro row.
        SQL.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSincronizacaoAdministradoraFidelidade FROM Parametro),0) <> 0)")
        ' Skips a product whose key already sits in the pending table, so a product changed many
        ' times has at most one pending entry.
        SQL.AppendLine("                 And ((NOT EXISTS(SELECT B.* FROM SincronizacaoAdministradoraFidelidade As B WHERE B.Nm_Tabela = 'PrecoProduto' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Produto))))")
        SQL.AppendLine("         ")
        ' The log insert has no duplicate check. Every qualifying row is logged, even when its key
        ' was already pending, so the log can hold the same key several times across statements.
        SQL.AppendLine("         INSERT INTO LogSincronizacaoAdministradoraFidelidade (Id_SincronizacaoAdministradoraFidelidade,Nm_Tabela,Ds_Chave,Hr_Sincronizacao)")
        SQL.AppendLine("         SELECT  Distinct")
        SQL.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_SincronizacaoAdministradoraFidelidade') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_Produto) As Id_SincronizacaoAdministradoraFidelidade,")
        SQL.AppendLine("                 'PrecoProduto' As Nm_Tabela,")
        SQL.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Produto) As Ds_Chave,")
        SQL.AppendLine("                 GETDATE() As Hr_Sincronizacao")
        SQL.AppendLine("         FROM    Inserted")
        SQL.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSincronizacaoAdministradoraFidelidade FROM Parametro),0) <> 0)")
        SQL.AppendLine("         ")
        SQL.AppendLine("         --Incrementa o campo Id_SincronizacaoAdministradoraFidelidade na tabela SequenciadorGeral          ")
        ' The same gates as the inserts apply here, so when synchronization is off the counter
        ' does not move.
        SQL.AppendLine("         UPDATE  SequenciadorGeral")
        SQL.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
        SQL.AppendLine("         WHERE   Nm_Atributo = 'Id_SincronizacaoAdministradoraFidelidade'")
        SQL.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSincronizacaoAdministradoraFidelidade FROM Parametro),0) <> 0)")
        SQL.AppendLine("      END")
        SQL.AppendLine("   END")
        SQL.AppendLine("")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns a query that yields a row containing 1 for each sysobjects entry whose name contains
    ''' NmObjeto anywhere. Any row means a match. Because this is a substring match, a short name
    ''' can match unrelated objects as well.
    ''' </summary>
    Friend Shared Function _verificarSeObjetoExisteNoBancoSQL(ByVal NmObjeto As String) As String
        Dim SQL As New System.Text.StringBuilder()

        ' Single quotes are doubled so the value stays inside the string literal. For example, A'B
        ' becomes '%A''B%'. The % and _ characters in the name still act as LIKE wildcards.
        SQL.Append("Select 1 FROM SYSOBJECTS WHERE  NAME Like '%").Append(Replace(NmObjeto, "'", "''")).Append("%'")

        Return SQL.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Returns a query listing the name of each database on the current instance except the four
    ''' system databases excluded below.
    ''' </summary>
    Friend Shared Function _obterOsBancoDeUmaIntanciaSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT name")
        SQL.AppendLine("FROM   sys.databases")
        SQL.AppendLine("WHERE  Name Not In ('master','tempdb','model','msdb')")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    Friend Shared Function _ObterComandoParaExcluirContraintDaTabelaSql() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("-- Inclur Cd_PessoaUsuaria em TipoRecebimentoIntegracao")
        ' First part: one drop command per foreign key in any table that references @NomeTabela.
        ' These keys depend on the referenced table's primary key, so they have to be dropped
        ' before that key can be.
        SQL.AppendLine("Select 'ALTER TABLE ' + Tabela.name + ' DROP CONSTRAINT ' + ChaveEstrangeira.name As DsComando")
        SQL.AppendLine("From    sys.foreign_keys As ChaveEstrangeira")
        SQL.AppendLine("        INNER JOIN sys.all_objects As Tabela ON Tabela.object_id = ChaveEstrangeira.parent_object_id")
        SQL.AppendLine("WHERE   OBJECT_NAME(ChaveEstrangeira.referenced_object_id) =@NomeTabela")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ALL")
        SQL.AppendLine("")
        ' Second part: the drop command for @NomeTabela's own primary key, limited to the dbo
        ' schema. It returns no row if the table has no primary key.
        SQL.AppendLine("Select 'ALTER TABLE ' + TABLE_NAME + ' DROP CONSTRAINT ' + CONSTRAINT_NAME As DsComando")
        SQL.AppendLine("From   INFORMATION_SCHEMA.TABLE_CONSTRAINTS ")
        SQL.AppendLine("Where  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = @NomeTabela")
        SQL.AppendLine("       And TABLE_SCHEMA ='dbo'")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

#Region "Atualizacao de estrutura"

#Region "Versao 13.55"

    ''' <summary>
    ''' Returns the 13.55 structure update. Because of the existence check, running the script again
    ''' is harmless once the column exists.
    ''' </summary>
    Friend Shared Function _ObterComandoAtualizarEstruturaDoBancoParaVersao1355Sql() As String
        Dim SQL As New System.Text.StringBuilder

        ' IF applies only to the single statement that follows, which here is the ALTER TABLE. Any
        ' statement appended later would run unconditionally.
        SQL.AppendLine("If Not Exists(Select *  From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ItemNotaSaida' And COLUMN_NAME = 'Vl_Comissao')")
        SQL.AppendLine("ALTER TABLE ItemNotaSaida")
        SQL.AppendLine("ADD Vl_Comissao Decimal(10, 3) NULL")

        Return SQL.ToString
    End Function

#End Region

#Region "Versao 13.57"

    ''' <summary>
    ''' Returns the 13.57 structure update: a new loyalty accrual table for sales notes, plus
    ''' several data corrections. The CREATE TABLE has no existence guard, so the script expects the
    ''' table to be absent. The referenced AdministradoraFidelidade and NotaSaida tables, with
    ''' matching keys, must already exist.
    ''' </summary>
    Friend Shared Function _ObterComandoAtualizarEstruturaDoBancoParaVersao1357Sql() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("CREATE TABLE AcumuloFidelidadeAdministradoraNotaSaida(")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	Cd_AdministradoraFidelidade int  NOT NULL ,")
        SQL.AppendLine("	Cd_TipoNF            tinyint  NOT NULL ,")
        SQL.AppendLine("	No_Nota              int  NOT NULL )")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        ' The clustered primary key covers all four columns, so a company, loyalty administrator
        ' and note combination can appear only once.
        SQL.AppendLine("	ADD  PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_AdministradoraFidelidade ASC,Cd_TipoNF ASC,No_Nota ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE NONCLUSTERED INDEX XIF1AcumuloFidelidadeAdministradoraNotaSaida ON AcumuloFidelidadeAdministradoraNotaSaida(")
        SQL.AppendLine("	Cd_AdministradoraFidelidade  ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE NONCLUSTERED INDEX XIF2AcumuloFidelidadeAdministradoraNotaSaida ON AcumuloFidelidadeAdministradoraNotaSaida(")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("    Cd_TipoNF             ASC,")
        SQL.AppendLine("	No_Nota               ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_AdministradoraFidelidade) REFERENCES AdministradoraFidelidade(Cd_AdministradoraFidelidade)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        ' This composite foreign key requires each row to point at an existing NotaSaida with the
        ' same company, note type and note number.
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        SQL.AppendLine("")
        ' The guard checks the catalog for a Ds_ChaveNfe column on an object named CTRC. It
        ' protects only the ALTER TABLE directly below it.
        SQL.AppendLine("IF NOT EXISTS(SELECT sys.all_objects.*")
        SQL.AppendLine("              FROM   sys.all_columns")
        SQL.AppendLine("                     INNER JOIN sys.all_objects ON sys.all_objects.object_id = sys.all_columns.object_id")
        SQL.AppendLine("              WHERE  sys.all_objects.name = 'CTRC'")
        SQL.AppendLine("                     And sys.all_columns.name = 'Ds_ChaveNfe')")
        SQL.AppendLine("ALTER TABLE CTRC")
        SQL.AppendLine("ADD   Ds_ChaveNfe varchar(44) NULL")
        ' This and the following UPDATEs are outside the IF, so they run every time the script
        ' runs, whether or not the column was added.
        SQL.AppendLine("UpDate Usuario")
        SQL.AppendLine("Set    FlCCliente_C = 1")
        SQL.AppendLine("Where  FlCCliente_C = '0'")
        SQL.AppendLine("")
        ' Replaces both NULL and 0 payment codes with 99. Rows that already hold another value
        ' keep it.
        SQL.AppendLine("UPDATE TipoRecebimento")
        SQL.AppendLine("SET    No_FormaPagamentoNfe = 99")
        SQL.AppendLine("WHERE  IsNull(No_FormaPagamentoNfe, 0) = 0")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE BandeiraCartao")
        SQL.AppendLine("SET    No_TipoBandeiraNfe = 99")
        SQL.AppendLine("WHERE  IsNull(No_TipoBandeiraNfe, 0) = 0")
        SQL.AppendLine("")
        ' Runs after the general update above, so card brands whose name contains AMEX end at 3
        ' even if they were just set to 99.
        SQL.AppendLine("UPDATE BandeiraCartao")
        SQL.AppendLine("SET    No_TipoBandeiraNfe = 3")
        SQL.AppendLine("WHERE  Nm_BandeiraCartao Like '%AMEX%'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE TipoVenda")
        SQL.AppendLine("SET Ic_Ativo = 0")
        ' Deactivates these three fixed sale types. It is a plain UPDATE, so reruns leave them
        ' inactive.
        SQL.AppendLine("WHERE Cd_TipoVenda In (11, 22, 23) ")
        SQL.AppendLine("")

        Return SQL.ToString()
    End Function

#End Region

#Region "Versao 13.60"

    ''' <summary>
    ''' Returns the 13.60 update, which registers three reports for every EmpresaUsuaria. Each
    ''' INSERT ... SELECT uses a LEFT JOIN with an IS NULL filter, so it inserts only for companies
    ''' that lack that report code. Reruns therefore add nothing new.
    ''' </summary>
    Friend Shared Function _ObterComandoAtualizarEstruturaDoBancoParaVersao1360Sql() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        SQL.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        ' One row per company without report 264. For example, with companies 1 and 2 where 1
        ' already has 264, only company 2 receives a row.
        SQL.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("            264 As Cd_Relatorio,")
        SQL.AppendLine("            1 As Cd_FiltroRelatorio,")
        SQL.AppendLine("            'PDV' As Ds_LocalRelatorio,")
        SQL.AppendLine("            'TransacaoTEF01.rpt' As Nm_ArquivoRelatorio,")
        SQL.AppendLine("            'Transação TEF' As Ds_Relatorio,")
        SQL.AppendLine("            '-' As Ds_Agrupamento,")
        SQL.AppendLine("            NULL As Ds_Aplicacao,")
        SQL.AppendLine("            1 As Ic_Ativo,")
        SQL.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        SQL.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        SQL.AppendLine("            1 As No_LocalChamada,")
        SQL.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        SQL.AppendLine("            NULL As Ic_UtilizadoSistema05")
        SQL.AppendLine("FROM        EmpresaUsuaria")
        SQL.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' The report code belongs in the join condition, not in WHERE. Otherwise a company having
        ' any other report would join and never be treated as missing this one.
        SQL.AppendLine("                   And Cd_Relatorio = 264")
        SQL.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")
        ' Same pattern for report 265, with filter 28 and grouping by client and product.
        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        SQL.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("            265 As Cd_Relatorio,")
        SQL.AppendLine("            28 As Cd_FiltroRelatorio,")
        SQL.AppendLine("            'Margem de contribuicao' As Ds_LocalRelatorio,")
        SQL.AppendLine("            'RelKardex09C-PorCliente.rpt' As Nm_ArquivoRelatorio,")
        SQL.AppendLine("            'Margem de Contribuição,por período de abertura de caixa' As Ds_Relatorio,")
        SQL.AppendLine("            'Cliente e Produto' As Ds_Agrupamento,")
        SQL.AppendLine("            NULL As Ds_Aplicacao,")
        SQL.AppendLine("            1 As Ic_Ativo,")
        SQL.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        SQL.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        SQL.AppendLine("            1 As No_LocalChamada,")
        SQL.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        SQL.AppendLine("            NULL As Ic_UtilizadoSistema05")
        SQL.AppendLine("FROM        EmpresaUsuaria")
        SQL.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Cd_Relatorio = 265")
        SQL.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")
        ' Same pattern for report 266, which differs from 265 only in its file and description.
        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        SQL.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("            266 As Cd_Relatorio,")
        SQL.AppendLine("            28 As Cd_FiltroRelatorio,")
        SQL.AppendLine("            'Margem de contribuicao' As Ds_LocalRelatorio,")
        SQL.AppendLine("            'RelKardex09B-PorCliente.rpt' As Nm_ArquivoRelatorio,")
        SQL.AppendLine("            'Margem de Contribuição,por período de emissão' As Ds_Relatorio,")
        SQL.AppendLine("            'Cliente e Produto' As Ds_Agrupamento,")
        SQL.AppendLine("            NULL As Ds_Aplicacao,")
        SQL.AppendLine("            1 As Ic_Ativo,")
        SQL.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        SQL.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        SQL.AppendLine("            1 As No_LocalChamada,")
        SQL.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        SQL.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        SQL.AppendLine("            NULL As Ic_UtilizadoSistema05")
        SQL.AppendLine("FROM        EmpresaUsuaria")
        SQL.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Cd_Relatorio = 266")
        SQL.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")

        Return SQL.ToString()
    End Function

#End Region

#Region "Versao 13.70"

#Region "Parte 1"

    ''' <summary>
    ''' Returns the first part of the 13.70 update: three ICMS ST tables and one index on
    ''' ItemNotaEntrada. None of the CREATE statements is guarded, so the script expects these
    ''' objects to be absent. Estoque, Kardex and Produto must already exist with the referenced key
    ''' columns.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1Sql() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("CREATE TABLE IcmsStDoEstoque(")
        SQL.AppendLine("	Cd_PessoaUsuaria           int  NOT NULL ,")
        SQL.AppendLine("	Cd_Produto                 int  NOT NULL ,")
        SQL.AppendLine("	Dt_Movimento               datetime  NOT NULL ,")
        SQL.AppendLine("	Cd_TipoKardex              integer  NOT NULL ,")
        SQL.AppendLine("	Vl_IcmsStInicialPorUnidade decimal(15,6)  NOT NULL ,")
        SQL.AppendLine("	Vl_IcmsStEntradaPorUnidade decimal(15,6)  NOT NULL ,")
        SQL.AppendLine("	Vl_IcmsStFinalPorUnidade   decimal(15,6)  NOT NULL ,")
        SQL.AppendLine("	Qt_UnidadeVendida          decimal(12,3)  NOT NULL ,")
        SQL.AppendLine("	Vl_TotalVendido            money  NOT NULL ,")
        ' The primary key and the foreign key use the same four columns, so each stock movement in
        ' Estoque has at most one ICMS ST row here.
        SQL.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Dt_Movimento ASC,Cd_TipoKardex ASC),")
        SQL.AppendLine("	 FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto,Dt_Movimento,Cd_TipoKardex) REFERENCES Estoque(Cd_PessoaUsuaria,Cd_Produto,Dt_Movimento,Cd_TipoKardex))")
        SQL.AppendLine("")
        ' Repeats the primary key's column set as a separate unique nonclustered index, keyed on
        ' exactly the same columns.
        SQL.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1IcmsStDoEstoque ON IcmsStDoEstoque( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Produto            ASC,")
        SQL.AppendLine("	Dt_Movimento          ASC,")
        SQL.AppendLine("	Cd_TipoKardex         ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE TABLE IcmsStDoKardex( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	Cd_Kardex            integer  NOT NULL ,")
        SQL.AppendLine("	Vl_BaseCalculoIcmsST decimal(15,6)  NOT NULL ,")
        SQL.AppendLine("	Tx_AliquotaIcmsST    numeric(5,2)  NULL ,")
        SQL.AppendLine("	Vl_IcmsST            decimal(15,6)  NULL ,")
        SQL.AppendLine("	Vl_IcmsSTPorUnidade  decimal(15,6)  NULL ,")
        ' One row per kardex entry, tied to Kardex by the same two-column key.
        SQL.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Kardex ASC),")
        SQL.AppendLine("	 FOREIGN KEY (Cd_PessoaUsuaria,Cd_Kardex) REFERENCES Kardex(Cd_PessoaUsuaria,Cd_Kardex))")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1IcmsStDoKardex ON IcmsStDoKardex(")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Kardex             ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE TABLE ClassificacaoFiscalProduto(")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	No_Mes               integer  NOT NULL ,")
        SQL.AppendLine("	No_Ano               integer  NOT NULL ,")
        SQL.AppendLine("	Cd_Produto           int  NOT NULL ,")
        SQL.AppendLine("	Tx_IcmsStAnterior    decimal(5,2)  NULL ,")
        ' The key includes month and year, so a product can hold one prior ICMS ST rate per
        ' company per month.
        SQL.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,No_Mes ASC,No_Ano ASC,Cd_Produto ASC),")
        SQL.AppendLine("	 FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto) REFERENCES Produto(Cd_PessoaUsuaria,Cd_Produto))")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE NONCLUSTERED INDEX XIF1ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto(")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Produto            ASC)")
        SQL.AppendLine("")
        ' The INCLUDE list stores these columns in the index leaf. Queries filtering
        ' ItemNotaEntrada by company and tax situation can then read them without looking up the
        ' base table.
        SQL.AppendLine("CREATE NONCLUSTERED INDEX ItemNotaEntrada_03")
        SQL.AppendLine("ON ItemNotaEntrada (Cd_PessoaUsuaria,No_SitTributaria)")
        SQL.AppendLine("INCLUDE(No_Entrada,Qt_UnidadeItem,Tx_Icms,Vl_IcmsSTItem,Vl_IcmsStAnterior,Vl_BaseCalculoIcmsStAnterior,Vl_BaseCalculoIcmsSt,Vl_BaseCalculoIcms,Cd_Kardex)")

        Return SQL.ToString()
    End Function

#End Region

#End Region

#End Region

End Class
