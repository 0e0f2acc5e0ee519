' Builds T-SQL upgrade scripts as plain strings for a SQL Server database, one shared function per
' numbered part, and leaves running them to the caller, since nothing here opens a connection.
' Each function appends lines to its own StringBuilder and returns the text. Nearly every
' statement sits under an existence test on a row key, on INFORMATION_SCHEMA.COLUMNS or on
' OBJECT_ID, so a script run twice leaves the same result. The unguarded UPDATEs in the 1510
' Parte3 script assign fixed values and are repeatable too. Some parts depend on earlier ones.
' Report filter 42 is written in the 1510 Parte2 script before Parte3 assigns it to reports. The
' comodato CFOP columns are added in the 1512 Parte1 script before Parte2 fills them.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "AtualizarEstruturaDoBanco"

    ''' <summary>
    ''' Returns a script that registers report filter 42, adds five report definitions for user 1,
    ''' and lists eight reports under 'ClienteInterno' plus three under other locations in
    ''' LocalRelatorioMostrado. Every statement is guarded, so the script can run again without
    ''' creating duplicate rows.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2SQL() As String

        ' A fresh builder on each call means the function keeps no state between calls and always
        ' returns the same text.
        Dim ret As New StringBuilder

        ' In T-SQL an IF applies only to the single statement that follows it. Each guard must
        ' therefore sit directly above its own INSERT or UPDATE, and a second statement added
        ' below would run unconditionally.
        ret.AppendLine("If Not Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 42)")
        ret.AppendLine("INSERT INTO FiltroRelatorio")
        ret.AppendLine("           (Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_FiltroRelatorio")
        ret.AppendLine("           ,Ds_FiltroRelatorio)")
        ret.AppendLine("VALUES (42,'ClienteDataEmissaoDataVencimentoTipoRecebimento','Clíente, data de emissao, data de vencimento e tipos de recebimentos')")
        ret.AppendLine("")
        ' This runs right after the insert above. On a fresh database it rewrites the same text.
        ' Where row 42 already existed with other text, it overwrites Nm_ FiltroRelatorio and
        ' Ds_FiltroRelatorio so both end up matching the values here.
        ret.AppendLine("IF Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 42)")
        ret.AppendLine("UPDATE FiltroRelatorio")
        ret.AppendLine("Set   Nm_FiltroRelatorio = 'ClienteDataEmissaoDataVencimentoTipoRecebimento'")
        ret.AppendLine("     ,Ds_FiltroRelatorio = 'Clíente, data de emissao, data de vencimento e tipos de recebimentos'")
        ret.AppendLine("WHERE Cd_FiltroRelatorio = 42")
        ret.AppendLine("")
        ' Reports are keyed by the pair Cd_PessoaUsuaria and Cd_Relatorio. The guard tests both,
        ' so a report 72 that exists for another user does not stop this insert for user 1.
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 72)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ' Values map by position to the column list above. User 1, report 72, filter 42, file
        ' 'RelContaAReceber1.rpt', grouping 'Cliente e Vencimento', Ds_Aplicacao NULL, Ic_Ativo 1,
        ' No_ExecutarAntesChamadaRelatorio 0, and the last four columns NULL. Adding a column to
        ' the list requires a value in the same position in every insert.
        ret.AppendLine("	      (1,72,42,'RelContaAReceber1.rpt', 'Cliente e Vencimento',NULL,1,0,NULL,NULL,NULL,NULL)")
        ret.AppendLine("")
        ' Report 73 uses the same filter 42 as report 72 but a different .rpt file and grouping
        ' label. Both point at the filter row written at the top of this script.
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 73)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ret.AppendLine("	      (1,73,42,'RelContaAReceber2.rpt', 'Cliente e Identificação',NULL,1,0,NULL,NULL,NULL,NULL)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 174)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ' Report 174 uses filter 11, not 42. Its Ds_CamposFiltrosDesabilitar holds one field name,
        ' 'NoSituacaoCredito'. The Parte3 script later gives report 108 the same value.
        ret.AppendLine("	      (1,174,11,'RelRestricaoDeVenda.rpt', 'Cliente',NULL,1,0,NULL,NULL,'NoSituacaoCredito',NULL)")
        ret.AppendLine("")
        ' Reports 219 and 225 both use filter 28. They differ in file, grouping and the filter
        ' fields they disable.
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 219)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ret.AppendLine("	      (1,219,28,'RelCupomFiscal22.rpt', 'Produto',NULL,1,0,NULL,NULL,NULL,NULL)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 225)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ' Ds_CamposFiltrosDesabilitar is a comma-separated list with no spaces. Here it names two
        ' fields. The Parte3 script writes the same string to reports 202, 218, 265 and 266, so
        ' any code reading these lists must split on commas alone.
        ret.AppendLine("	      (1,225,28,'RelCupomFiscal30.rpt', 'Cliente e Produto',NULL,1,0,NULL,NULL,'IcMostrarVendaAcertada,IcMostrarVendaAPrazo',NULL)")
        ret.AppendLine("")
        ' Lines starting with -- are T-SQL comments inside the script. They reach the server but
        ' execute nothing.
        ret.AppendLine("--INSERT TABELA LocalRelatorioMostrado")
        ret.AppendLine("--Relatorios internos")
        ret.AppendLine("")
        ' LocalRelatorioMostrado rows are guarded on user, report and Ds_LocalRelatorio together.
        ' One report can therefore appear in several locations, one row per location, without a
        ' guard blocking the others.
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 72 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ' Every row inserted here sets Ic_UtilizadoSistema01 to 1 and Ic_UtilizadoSistema05 to 0.
        ret.AppendLine("           (1,72,'ClienteInterno','Conta a receber pendente - faturado e não faturado - todos',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 73 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,73,'ClienteInterno','Conta a receber pendente - faturado e não faturado - todos',1,0)")
        ret.AppendLine("")
        ' Reports 108 and 122 get location rows here but no Relatorio insert in this script. Only
        ' their listing under 'ClienteInterno' is ensured.
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 108 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,108,'ClienteInterno','Contas a receber liquidada',1,0)")
        ret.AppendLine("")
        ' The description inserted here for report 122 matches the text that the Parte3 script
        ' later writes to every LocalRelatorioMostrado row of report 122.
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 122 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,122,'ClienteInterno','Conta a receber pendente - faturado e não faturado - todos',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 174 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,174,'ClienteInterno','Itens com venda proibida',1,0)")
        ret.AppendLine("")
        ' Report 218 is listed here, but this script inserts no Relatorio row for it. The Parte3
        ' script later only updates its filter fields.
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 218 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,218,'ClienteInterno','Relação de abastecimentos e produtos, por período de emissão',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 219 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,219,'ClienteInterno','Vendas, por período de emissão (Cupom fiscal e Nfce)',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 225 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,225,'ClienteInterno','Vendas com preço diferenciado, por período de emissão (Cupom fiscal e Nfce)',1,0)")
        ret.AppendLine("")
        ' Reports 72 and 73 are listed again under 'Conta a receber', and report 225 under 'Venda
        ' com desconto'. The location text is part of each guard, so these inserts do not collide
        ' with the 'ClienteInterno' rows above.
        ret.AppendLine("--Relatorios Externos")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 72 And Ds_LocalRelatorio = 'Conta a receber')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,72,'Conta a receber','Conta a receber pendente - faturado e não faturado - todos',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 73 And Ds_LocalRelatorio = 'Conta a receber')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,73,'Conta a receber','Conta a receber pendente - faturado e não faturado - todos',1,0)")
        ret.AppendLine("")
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 225 And Ds_LocalRelatorio = 'Venda com desconto')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,225,'Venda com desconto','Vendas com preço diferenciado, por período de emissão (Cupom fiscal e Nfce)',1,0)")
        ret.AppendLine("")

        ' AppendLine ends every line with a newline, so each statement starts on its own line. The
        ' empty AppendLine calls only add blank separator lines between statements.
        Return ret.ToString

    End Function

    ''' <summary>
    ''' Returns unguarded UPDATEs that assign constant values. Running the script again sets the
    ''' same values, so a rerun leaves the result unchanged.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3SQL() As String

        Dim ret As New StringBuilder

        ret.AppendLine("UPDATE Relatorio")
        ret.AppendLine("SET    Ic_Ativo = 0")
        ' This clears Ic_Ativo for all eighteen listed report codes and keeps the rows. The filter
        ' is on Cd_Relatorio only, so the change hits matching rows for every Cd_PessoaUsuaria,
        ' not just user 1.
        ret.AppendLine("WHERE  Cd_Relatorio IN (43,44,49,46,47,48,53,54,55,109,110,121,207,213,214,244,278,279)")

        ret.AppendLine("")

        ' This gives report 108 the same disabled field that the Parte2 script inserts for report
        ' 174. It overwrites whatever list report 108 held before.
        ret.AppendLine("UPDATE Relatorio")
        ret.AppendLine("SET    Ds_CamposFiltrosDesabilitar = 'NoSituacaoCredito'")
        ret.AppendLine("WHERE  Cd_Relatorio = 108")

        ret.AppendLine("")

        ' The WHERE tests only Cd_Relatorio. Every location and every user row for report 122
        ' receives this description, including the 'ClienteInterno' row inserted by the Parte2
        ' script.
        ret.AppendLine("Update LocalRelatorioMostrado")
        ret.AppendLine("set    Ds_Relatorio = 'Conta a receber pendente - faturado e não faturado - todos'")
        ret.AppendLine("where  Cd_Relatorio = 122")

        ret.AppendLine("")

        ' This points report 45 at filter 42, which the Parte2 script creates if missing. Running
        ' this part without Parte2 leaves report 45 referencing a filter code that may not exist.
        ret.AppendLine("Update Relatorio")
        ret.AppendLine("set    Cd_FiltroRelatorio = 42")
        ret.AppendLine("where  Cd_Relatorio = 45")

        ret.AppendLine("")

        ' Report 45 keeps the shared pending-receivables wording, with a suffix in parentheses
        ' that sets it apart from reports 72, 73 and 122.
        ret.AppendLine("Update LocalRelatorioMostrado")
        ret.AppendLine("set    Ds_Relatorio = 'Conta a receber pendente - faturado e não faturado - todos (somado por cliente e faixa de atraso)'")
        ret.AppendLine("where  Cd_Relatorio = 45")

        ret.AppendLine("")

        ret.AppendLine("UPDATE Relatorio")
        ret.AppendLine("SET    Ds_CamposFiltrosDesabilitar = 'IcMostrarVendaAcertada,IcMostrarVendaAPrazo'")
        ' An IN list matches a row once however often a value repeats. The repeated 218 entries
        ' therefore update report 218 a single time, and the statement covers four distinct codes:
        ' 202, 218, 265 and 266.
        ret.AppendLine("WHERE  Cd_Relatorio IN (202,218,218,218,265,266)")

        ret.AppendLine("")

        ' Report 122 also moves to filter 42, alongside reports 45, 72 and 73.
        ret.AppendLine("Update Relatorio")
        ret.AppendLine("Set    Cd_FiltroRelatorio = 42")
        ret.AppendLine("Where  Cd_Relatorio = 122")

        ret.AppendLine("")

        Return ret.ToString

    End Function

    ''' <summary>
    ''' Returns schema changes: two nullable CFOP columns on NaturezaProduto, removal of two
    ''' Relatorio triggers when present, and a new nullable Relatorio column. Each step checks the
    ''' catalogue first, so a rerun does nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1SQL() As String

        Dim ret As New StringBuilder

        ' INFORMATION_SCHEMA.COLUMNS has a row per existing column. When the column is already
        ' present, the ALTER is skipped and the script can run again safely.
        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NaturezaProduto'")
        ret.AppendLine("                     And COLUMN_NAME = 'Cd_CFOPComodatoEstadual')")
        ret.AppendLine("Alter Table NaturezaProduto")
        ret.AppendLine("Add Cd_CFOPComodatoEstadual Varchar(4) NULL")

        ret.AppendLine("")

        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NaturezaProduto'")
        ret.AppendLine("                     And COLUMN_NAME = 'Cd_CFOPComodatoInterestadual')")
        ret.AppendLine("Alter Table NaturezaProduto")
        ret.AppendLine("Add Cd_CFOPComodatoInterestadual Varchar(4) NULL")

        ret.AppendLine("")

        ' OBJECT_ID with type 'TR' returns NULL when no trigger of that name exists. DROP TRIGGER
        ' runs only when there is something to drop, which avoids an error on databases that never
        ' had the trigger.
        ret.AppendLine("If OBJECT_ID('TriggerRelatorio_AI', 'TR') IS NOT NULL")
        ret.AppendLine("DROP TRIGGER TriggerRelatorio_AI")

        ret.AppendLine("")

        ret.AppendLine("If OBJECT_ID('TriggerRelatorio_E', 'TR') IS NOT NULL")
        ret.AppendLine("DROP TRIGGER TriggerRelatorio_E")

        ret.AppendLine("")

        ' Declaring the column NULL lets SQL Server add it to a table that already has rows
        ' without supplying a default. Existing reports simply get NULL.
        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'Relatorio'")
        ret.AppendLine("                     And COLUMN_NAME = 'Ds_CampoFiltroNaoAtribuirParametro')")
        ret.AppendLine("ALTER TABLE Relatorio")
        ret.AppendLine("ADD Ds_CampoFiltroNaoAtribuirParametro Varchar(200) NULL")

        Return ret.ToString

    End Function

    ''' <summary>
    ''' Returns a script that fills the two comodato CFOP columns for Cd_Natureza 5, then adds
    ''' report 229 and its 'ClienteInterno' listing for user 1.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2SQL() As String

        Dim ret As New StringBuilder

        ' The UPDATE runs only if the 1512 Parte1 script has added the column. Where the column is
        ' absent, the statement is skipped.
        ret.AppendLine("If Exists(Select *")
        ret.AppendLine("          From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("                 Where TABLE_NAME = 'NaturezaProduto'")
        ret.AppendLine("                       And COLUMN_NAME = 'Cd_CFOPComodatoEstadual')")
        ' The value '5908' is a four-character string that fits Varchar(4). The 1513 Parte1 script
        ' inserts the same code into the CFOP table, with the description given there.
        ret.AppendLine("UpDate NaturezaProduto")
        ret.AppendLine("Set    Cd_CFOPComodatoEstadual = '5908'")
        ret.AppendLine("Where  Cd_Natureza = 5")

        ret.AppendLine("")

        ret.AppendLine("If Exists(Select *")
        ret.AppendLine("          From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("                 Where TABLE_NAME = 'NaturezaProduto'")
        ret.AppendLine("                       And COLUMN_NAME = 'Cd_CFOPComodatoInterestadual')")
        ret.AppendLine("UpDate NaturezaProduto")
        ret.AppendLine("Set    Cd_CFOPComodatoInterestadual = '6908'")
        ret.AppendLine("Where  Cd_Natureza = 5")

        ret.AppendLine("")

        ret.AppendLine("--TABELA RELATORIO")
        ret.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 229)")
        ret.AppendLine("INSERT INTO Relatorio")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Cd_FiltroRelatorio")
        ret.AppendLine("           ,Nm_ArquivoRelatorio")
        ret.AppendLine("           ,Ds_Agrupamento")
        ret.AppendLine("           ,Ds_Aplicacao")
        ret.AppendLine("           ,Ic_Ativo")
        ret.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        ret.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        ret.AppendLine("           ,Ic_ExigirSincronizacao")
        ret.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        ret.AppendLine("           ,Ds_CamposFiltrosObrigatorio)")
        ret.AppendLine("VALUES")
        ' Worked mapping: filter 28, file 'RelNegociacaoDePreco03.rpt', grouping 'Produto',
        ' Ic_Ativo 1. Five field names go to Ds_CamposFiltrosDesabilitar and four to
        ' Ds_CamposFiltrosObrigatorio. Every name in the second list also appears in the first,
        ' and CdCliente appears only in the first.
        ret.AppendLine("	      (1,229,28,'RelNegociacaoDePreco03.rpt', 'Produto',NULL,1,0,NULL,NULL,'DtInicial,DtFinal,CdCliente,IcMostrarVendaAcertada,IcMostrarVendaAPrazo','DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo')")
        ret.AppendLine("")

        ret.AppendLine("--TABELA LOCALRELATORIOMOSTRADO")
        ret.AppendLine("")
        ' Only the 'ClienteInterno' location is added for report 229.
        ret.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 229 And Ds_LocalRelatorio = 'ClienteInterno')")
        ret.AppendLine("INSERT INTO LocalRelatorioMostrado")
        ret.AppendLine("           (Cd_PessoaUsuaria")
        ret.AppendLine("           ,Cd_Relatorio")
        ret.AppendLine("           ,Ds_LocalRelatorio")
        ret.AppendLine("           ,Ds_Relatorio")
        ret.AppendLine("           ,Ic_UtilizadoSistema01")
        ret.AppendLine("           ,Ic_UtilizadoSistema05)")
        ret.AppendLine("VALUES")
        ret.AppendLine("           (1,229,'ClienteInterno','Produtos com preço negociado',1,0)")
        ret.AppendLine("")

        Return ret.ToString

    End Function

    ''' <summary>
    ''' Returns a single guarded insert into CFOP for code '5908', the value the 1512 Parte2 script
    ''' writes into NaturezaProduto.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1SQL() As String

        Dim ret As New StringBuilder

        ' The guard tests only Cd_Cfop. An existing '5908' row is left as it is, even when its
        ' description or flags differ from the values below.
        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   CFOP")
        ret.AppendLine("			  Where  Cd_Cfop = '5908')")
        ' The eight values map by position. After the code and description, the six numeric
        ' columns from No_NaturezaPisCofins to No_BDFezAtualizacao all receive 0.
        ret.AppendLine("Insert Into CFOP (Cd_Cfop ,Ds_Cfop,No_NaturezaPisCofins,Ic_GeraCreditoPisCofins ,Ic_GeraCreditoIcms,Ic_Sincronizado,No_Atualizacao,No_BDFezAtualizacao)")
        ret.AppendLine("           Values('5908','REMESSA DE BEM POR CONTA DE CONTRATO DE COMODATO',0,0,0,0,0,0)")

        ret.AppendLine("")

        Return ret.ToString

    End Function

    ''' <summary>
    ''' Returns a script that adds five nullable columns to NotaSaida, each under its own guard. A
    ''' partly upgraded table gains only the columns it is still missing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1SQL() As String

        Dim ret As New StringBuilder

        ' No_ModalidadeDoFrete is an int and Qt_VolumeTransportado a bigint. The two weights use
        ' float and the volume kind uses Varchar(60). All five are NULL, so existing rows need no
        ' value.
        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NotaSaida'")
        ret.AppendLine("                      And COLUMN_NAME = 'No_ModalidadeDoFrete')")
        ret.AppendLine("Alter Table NotaSaida")
        ret.AppendLine("Add No_ModalidadeDoFrete int NULL")

        ret.AppendLine("")

        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NotaSaida'")
        ret.AppendLine("                     And COLUMN_NAME = 'Ds_EspecieDoVolumeTransportado')")
        ret.AppendLine("Alter Table NotaSaida")
        ret.AppendLine("Add Ds_EspecieDoVolumeTransportado Varchar(60) NULL")

        ret.AppendLine("")

        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NotaSaida'")
        ret.AppendLine("                     And COLUMN_NAME = 'Qt_VolumeTransportado')")
        ret.AppendLine("Alter Table NotaSaida")
        ret.AppendLine("Add Qt_VolumeTransportado bigint NULL")

        ret.AppendLine("")

        ' This guard differs from its neighbours only in indentation. Whitespace has no effect in
        ' T-SQL, so the condition works the same way.
        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("                     Where TABLE_NAME = 'NotaSaida'")
        ret.AppendLine("                     And COLUMN_NAME = 'Qt_PesoLiquido')")
        ret.AppendLine("Alter Table NotaSaida")
        ret.AppendLine("Add   Qt_PesoLiquido float NULL")

        ret.AppendLine("")

        ret.AppendLine("If Not Exists(Select *")
        ret.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        ret.AppendLine("              Where  TABLE_NAME = 'NotaSaida'")
        ret.AppendLine("                     And COLUMN_NAME = 'Qt_PesoBruto')")
        ret.AppendLine("Alter Table NotaSaida")
        ret.AppendLine("Add Qt_PesoBruto float NULL")

        ret.AppendLine("")

        ' The returned text ends with a blank line, as every script in this group does.
        Return ret.ToString

    End Function

#End Region

End Class
