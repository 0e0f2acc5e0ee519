' Builds the T-SQL scripts that migrate the schema and seed data for three numbered database
' versions; each function returns one script as text and executes nothing itself. Each function
' appends statements line by line to a StringBuilder, separates groups with blank lines, and
' returns the whole text as a single batch with no GO separators. The 1486 script moves report
' placement data into LocalRelatorioMostrado and collapses duplicate report codes. The 1488 script
' rebuilds the PDV placements and adds a filter and a report, and the 1489 script seeds
' authorization modes. The scripts share database state: codes kept by the 1486 merges are the
' ones 1488 lists for PDV, and code 100, deleted in 1486, is recreated in 1488, so running them
' out of version order would lose that report.
Imports System.Text

Partial Class ParametroDALSQL

    ''' <summary>
    ''' Returns the script that copies placement columns out of Relatorio before dropping them, then
    ''' merges redundant report codes into the codes that are kept. Callers get the text only;
    ''' nothing is sent to the database here, and every statement has fixed values, so no input can
    ''' change the result.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2SQL() As String
        Dim sql As New StringBuilder

        ' This copy has to come before the ALTER TABLE below, because the columns it reads are
        ' dropped there and their data would otherwise be lost. The insert has no column list, so
        ' the select's order must match the table's column order: user, report, place,
        ' description, then the two flags.
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("SELECT Cd_PessoaUsuaria")
        sql.AppendLine("      ,Cd_Relatorio")
        ' The form name stored on each Relatorio row becomes the place name of its
        ' LocalRelatorioMostrado row, giving exactly one placement per existing report row.
        sql.AppendLine("      ,Nm_FormularioRelatorioOndeSeraMostado As Ds_LocalRelatorio")
        sql.AppendLine("	  ,Ds_Relatorio")
        ' Every copied row gets the constants 1 and 5 in the two flag columns, whatever Relatorio
        ' held in its five Ic_UtilizadoSistema columns, which are dropped just after.
        sql.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        sql.AppendLine("      ,5 As Ic_UtilizadoSistema05")
        sql.AppendLine("FROM   Relatorio")
        sql.AppendLine("")

        ' Drops the placement and system-flag columns in one statement, so Relatorio afterwards
        ' holds only the report itself and LocalRelatorioMostrado carries where it is shown.
        sql.AppendLine("ALTER TABLE Relatorio DROP COLUMN ")
        sql.AppendLine("      Nm_FormularioRelatorioOndeSeraMostado,")
        sql.AppendLine("	  Ds_Relatorio,")
        sql.AppendLine("	  Ic_UtilizadoSistema01,")
        sql.AppendLine("	  Ic_UtilizadoSistema02,")
        sql.AppendLine("	  Ic_UtilizadoSistema03,")
        sql.AppendLine("	  Ic_UtilizadoSistema04,")
        sql.AppendLine("	  Ic_UtilizadoSistema05")
        sql.AppendLine("")

        ' Each merge group follows the same three steps: repoint LocalRelatorioMostrado, repoint
        ' RelatorioFavorito, then delete the old Relatorio row. For example, rows with code 233
        ' become code 4 in both tables before 233 is deleted, so no placement or favorite is left
        ' pointing at a removed code.
        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("SET      Cd_Relatorio = 4")
        sql.AppendLine("WHERE    Cd_Relatorio = 233")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 4")
        sql.AppendLine("WHERE    Cd_Relatorio = 233")
        sql.AppendLine("")
        ' The delete filters only on Cd_Relatorio, so it removes code 233 for every
        ' Cd_PessoaUsuaria, not just one user.
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 233")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 5")
        sql.AppendLine("WHERE    Cd_Relatorio = 234")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 5")
        sql.AppendLine("WHERE    Cd_Relatorio = 234")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 234")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 18")
        sql.AppendLine("WHERE    Cd_Relatorio = 229")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 18")
        sql.AppendLine("WHERE    Cd_Relatorio = 229")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 229")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 218")
        sql.AppendLine("WHERE    Cd_Relatorio = 219")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 218")
        sql.AppendLine("WHERE    Cd_Relatorio = 219")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 219")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 105")
        sql.AppendLine("WHERE    Cd_Relatorio = 142")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 105")
        sql.AppendLine("WHERE    Cd_Relatorio = 142")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 142")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 187")
        sql.AppendLine("WHERE    Cd_Relatorio = 225")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 187")
        sql.AppendLine("WHERE    Cd_Relatorio = 225")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 225")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 257")
        sql.AppendLine("WHERE    Cd_Relatorio = 259")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 257")
        sql.AppendLine("WHERE    Cd_Relatorio = 259")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 259")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 258")
        sql.AppendLine("WHERE    Cd_Relatorio = 260")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 258")
        sql.AppendLine("WHERE    Cd_Relatorio = 260")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 260")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 173")
        sql.AppendLine("WHERE    Cd_Relatorio = 174")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 173")
        sql.AppendLine("WHERE    Cd_Relatorio = 174")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 174")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 71")
        ' An IN list folds several codes into one target: placements and favorites on 169, 72 or
        ' 73 all become 71. Because of that, one user can end up with more than one row for 71 if
        ' they had used several of the old codes.
        sql.AppendLine("WHERE    Cd_Relatorio In (169,72,73)")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 71")
        sql.AppendLine("WHERE    Cd_Relatorio In (169,72,73)")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio In (169,72,73)")
        sql.AppendLine("")

        ' Same three-step merge with a list: 166, 167 and 168 all collapse into 165.
        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 165")
        sql.AppendLine("WHERE    Cd_Relatorio In (166,167,168)")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 165")
        sql.AppendLine("WHERE    Cd_Relatorio In (166,167,168)")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio In (166,167,168)")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 103")
        sql.AppendLine("WHERE    Cd_Relatorio = 140")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 103")
        sql.AppendLine("WHERE    Cd_Relatorio = 140")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 140")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 104")
        sql.AppendLine("WHERE    Cd_Relatorio = 141")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 104")
        sql.AppendLine("WHERE    Cd_Relatorio = 141")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 141")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 205")
        sql.AppendLine("WHERE    Cd_Relatorio = 275")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 205")
        sql.AppendLine("WHERE    Cd_Relatorio = 275")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 275")
        sql.AppendLine("")

        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 186")
        sql.AppendLine("WHERE    Cd_Relatorio = 224")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 186")
        sql.AppendLine("WHERE    Cd_Relatorio = 224")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 224")
        sql.AppendLine("")

        ' Code 100 is folded into 99 and deleted here. The 1488 script later inserts a new
        ' Relatorio row with code 100 under a different filter, so that code is reused for a
        ' different report.
        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 99")
        sql.AppendLine("WHERE    Cd_Relatorio = 100")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 99")
        sql.AppendLine("WHERE    Cd_Relatorio = 100")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 100")
        sql.AppendLine("")

        ' Unlike the other groups, 251 and 252 have no replacement, so their placements and
        ' favorites are deleted rather than repointed. The child rows still go first, before the
        ' Relatorio rows they refer to.
        sql.AppendLine("DELETE   LocalRelatorioMostrado")
        sql.AppendLine("WHERE    Cd_Relatorio In (251,252)")
        sql.AppendLine("")
        sql.AppendLine("DELETE   RelatorioFavorito")
        sql.AppendLine("WHERE    Cd_Relatorio In (251,252)")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio In (251,252)")
        sql.AppendLine("")

        ' Code 264 merges into 261, which the 1488 script then places on PDV as the TEF
        ' transaction report.
        sql.AppendLine("UPDATE   LocalRelatorioMostrado")
        sql.AppendLine("Set      Cd_Relatorio = 261")
        sql.AppendLine("WHERE    Cd_Relatorio = 264")
        sql.AppendLine("")
        sql.AppendLine("UPDATE   RelatorioFavorito")
        sql.AppendLine("Set      Cd_Relatorio = 261")
        sql.AppendLine("WHERE    Cd_Relatorio = 264")
        sql.AppendLine("")
        sql.AppendLine("DELETE   Relatorio")
        sql.AppendLine("WHERE    Cd_Relatorio = 264")
        sql.AppendLine("")
        ' The result is one string holding about seventy statements; a caller running it as a
        ' single command gets all of them in one batch.
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the script that stops report syncing, resets the PDV placements to a fixed list for
    ''' user 1, and adds filter 41 with a report 100 that uses it. The later steps rely on this
    ''' order: the filter must exist before the report that names it, and the report before its
    ''' placements.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1SQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("--Drop para parar a sincronização de relatorios")
        ' The existence check matches by name in sys.objects only, so the drop runs whenever any
        ' object has that name. When no such object exists, the drop is skipped, and rerunning the
        ' script does not fail here.
        sql.AppendLine("If Exists (Select * From  sys.objects Where name = 'TriggerRelatorio_AI')")
        sql.AppendLine("DROP TRIGGER TriggerRelatorio_AI")
        sql.AppendLine("")
        sql.AppendLine("If Exists (Select * From  sys.objects Where name = 'TriggerRelatorio_E')")
        sql.AppendLine("DROP TRIGGER TriggerRelatorio_E")
        sql.AppendLine("")
        sql.AppendLine("--Deleta os relatorios do PDV")
        ' Removes the PDV placements for every user, while the inserts below recreate them only
        ' for Cd_PessoaUsuaria 1. Other users therefore lose their PDV entries.
        sql.AppendLine("DELETE LocalRelatorioMostrado")
        sql.AppendLine("WHERE  Ds_LocalRelatorio = 'PDV'")
        sql.AppendLine("")

        sql.AppendLine("--Recriar os relatorios do PDV")
        ' Right after the delete above, this guard and the ones below find no PDV row, so each
        ' insert runs on the first pass. The guards only stop duplicates if a matching row is
        ' somehow present.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 18 And Ds_LocalRelatorio = 'PDV')")
        ' Positional values follow the column order used in the 1486 copy: user, report, place,
        ' description, flag 01, flag 05. Here both flags are 1, not the 1 and 5 that the 1486 copy
        ' wrote.
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,18,'PDV','Resultado de Caixas',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 186 And Ds_LocalRelatorio = 'PDV')")
        ' Codes 186, 187 and 18 are targets of the 1486 merges (224, 225 and 229 were folded into
        ' them), so the PDV list only names codes that survive that script.
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,186,'PDV','Estoque de Combustíveis - Físico',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 187 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,187,'PDV','Estoque de Combustíveis - Sistema',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 205 And Ds_LocalRelatorio = 'PDV')")
        ' Code 205 is the target that absorbed 275 in the 1486 script.
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,205,'PDV','Lançamento Pontoprograma Fidelidade',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 221 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,221,'PDV','Combustíveis vendidos',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 222 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,222,'PDV','Combustiveis vendidos',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 223 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,223,'PDV','Encerrantes Caixa',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 226 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,226,'PDV','Produtos Vendidos - Sintético',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 227 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,227,'PDV','Recebimentos - Analítico',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 228 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,228,'PDV','Recebimentos - Sintético',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 230 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,230,'PDV','Serviços vendidos - Sintético',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 231 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,231,'PDV','Veículos bloqueados',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 232 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,232,'PDV','Vendas a Crédito - Analítico',1,1)")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 261 And Ds_LocalRelatorio = 'PDV')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,261,'PDV','Transação TEF',1,1)")
        sql.AppendLine("")

        sql.AppendLine("--iNSERT FITRO DE RELATORIO NOVO")
        ' The filter row is guarded by its code alone, so an existing filter 41 with different
        ' text is left untouched rather than updated.
        sql.AppendLine("IF NOT Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 41)")
        sql.AppendLine("Insert Into FiltroRelatorio Values(41,'DataInicialEFinalEHorarioInicialEFinalBicoSituacao','Data Inicial e final, Hora Inicial e final, bico e situação',NULL,NULL,0)")
        sql.AppendLine("")

        sql.AppendLine("--INSERT RELATORIO NOVO")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 100)")
        ' The third value is 41, the filter just inserted above; this row has to follow it. The
        ' guard checks user 1 and code 100, which the 1486 script deleted, so on a database
        ' upgraded in order this insert runs.
        sql.AppendLine("Insert Into Relatorio Values(1,100,41,'RelAbastecimento01.rpt','Bico', NULL,1,NULL,NULL,0,NULL,NULL,1,NULL)")
        sql.AppendLine("")

        sql.AppendLine("--RELATORIO EXTERNO                            ")
        ' Report 100 gets two placements, 'Bico' and 'BicoInterno', with the same description; the
        ' final flag is 0 here, unlike the PDV rows. Each is guarded separately, so one can be
        ' added even if the other already exists.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 100 And Ds_LocalRelatorio = 'Bico')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,100,'Bico','Abastecimentos (Todos em um periodo)',1,0)")
        sql.AppendLine("")

        sql.AppendLine("--RELATORIO INTERNO")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 100 And Ds_LocalRelatorio = 'BicoInterno')")
        sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,100,'BicoInterno','Abastecimentos (Todos em um periodo)',1,0)")
        sql.AppendLine("")

        ' As in the other functions, the text is returned unexecuted; a caller decides when and
        ' where it runs.
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns the script that seeds ModoAutorizacaoRecebimento with codes 1 through 9. Each insert
    ''' is guarded on its code, so rerunning the script adds only the missing codes and never
    ''' duplicates or changes rows that already exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1SQL() As String
        Dim sql As New StringBuilder

        ' The guard tests Cd_ModoAutorizacaoRecebimento only. If code 1 already exists with
        ' another description, that row is kept as it is, and this description is not applied.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 1)")
        ' Unlike the inserts in the other functions, this one names its columns, so it does not
        ' depend on the table's column order. Any column not listed must accept NULL or have a
        ' default.
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        ' The two path columns and the sync flag start as NULL for every seeded mode; nothing in
        ' this script fills them later.
        sql.AppendLine("     VALUES(1,'CARTAO TEF - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 2)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(2,'CHEQUE TEF - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 3)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(3,'CARTAO TECBAN - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 4)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(4,'CHEQUE TECBAN - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        ' Codes 5 to 7 follow the same guarded pattern; each block stands alone, so a failure or
        ' skip in one does not affect the others.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 5)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(5,'CARTAO SITEF - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 6)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(6,'CHEQUE SITEF - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 7)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(7,'CARTAO SITEF COMBUSTIVEL - TROCA ARQUIVOS',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 8)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        ' Codes 8 and 9 carry descriptions without the file-exchange suffix used by codes 1 to 7,
        ' but they are seeded the same way.
        sql.AppendLine("     VALUES(8,'CASHBACKBEBLUE',NULL,NULL,NULL)")
        sql.AppendLine("")

        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From   ModoAutorizacaoRecebimento")
        sql.AppendLine("			  Where  Cd_ModoAutorizacaoRecebimento = 9)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento(Cd_ModoAutorizacaoRecebimento,Ds_ModoAutorizacaoRecebimento,Ds_CaminhoRequisicao,Ds_CaminhoResposta,Ic_Sincronizado)")
        sql.AppendLine("     VALUES(9,'SAGE',NULL,NULL,NULL)")
        sql.AppendLine("")

        ' Nine guarded inserts are returned as one batch; on a fresh table all nine run, and on a
        ' fully seeded one none do.
        Return sql.ToString()
    End Function


End Class
