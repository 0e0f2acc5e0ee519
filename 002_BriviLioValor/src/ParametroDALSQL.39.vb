' Builds two T-SQL scripts as plain strings for a database upgrade step; neither function opens a
' connection or runs anything, so the caller must execute the returned text. Each Shared function
' appends lines to its own StringBuilder and returns it, so no state is shared between calls and
' each call rebuilds the same text. The first script seeds rows in Relatorio and then in
' LocalRelatorioMostrado for the same Cd_PessoaUsuaria and Cd_Relatorio pairs, and ends with one
' unconditional UPDATE. The second changes a column definition and adds columns, guarding each
' addition with a catalog lookup so the script can be run again.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Friend Class ParametroDALSQL
    ''' <summary>
    ''' Returns one batch with no GO separators, so the caller sends it as a single command; every
    ''' INSERT is wrapped in IF NOT EXISTS, which makes a second run insert nothing and leave
    ''' existing rows as they are.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao153Parte1SQL() As String
        Dim sql As New StringBuilder

        ' Lines that start with -- are T-SQL comments inside the script; the server ignores them,
        ' so removing them does not change what runs.
        sql.AppendLine("--INSERT TABELA RELATORIO")
        ' Without BEGIN/END, T-SQL's IF guards only the single statement after it, here the INSERT
        ' that ends with the VALUES row. Any statement added below the VALUES row would run
        ' whether or not the row already exists.
        sql.AppendLine("If Not Exists(Select * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 233)")
        ' The existence test looks only at Cd_PessoaUsuaria and Cd_Relatorio, so if row 233
        ' already exists with another file name or other flags, it is kept unchanged and this
        ' INSERT is skipped.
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
        ' Values map to the thirteen columns above by position, not by name. In this row
        ' 'Bandeira' goes to Ds_Agrupamento, 1 goes to Ic_Ativo and 'DtInicial,DtFinal' goes to
        ' Ds_CamposFiltrosObrigatorio, the twelfth column. Adding or moving a column means editing
        ' the column list and every VALUES row together.
        sql.AppendLine("	      (1,233,1,'MovimentoDiarioRecebivelCartao01.rpt', 'Bandeira',NULL,1,0,64,NULL,NULL,'DtInicial,DtFinal',NULL)")
        ' Blank lines are only for readability; each IF … INSERT … VALUES statement ends at its
        ' VALUES row, so no separator is needed between statements.
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 251)")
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
        ' Taken by position, the last three values are: both account-code fields in
        ' Ds_CamposFiltrosDesabilitar, only the initial one in Ds_CamposFiltrosObrigatorio, and
        ' only the final one in Ds_CampoFiltroNaoAtribuirParametro.
        sql.AppendLine("	      (1,251,3,'RelItemNotaSaida03.rpt', 'Produto',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 252)")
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
        sql.AppendLine("	      (1,252,3,'RelItemNotaSaida04.rpt','Veiculo',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 280)")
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
        ' Same filter lists as 251 and 252, except that the last column,
        ' Ds_CampoFiltroNaoAtribuirParametro, is NULL here instead of naming the final
        ' account-code field.
        sql.AppendLine("	      (1,280,3,'RelContaAReceber15.rpt','Veiculo',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 281)")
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
        sql.AppendLine("	      (1,281,3,'RelItemNotaSaida02.rpt','Produto',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 282)")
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
        ' Ds_Agrupamento is the literal '-' rather than NULL, and, as with 280, the last column is
        ' NULL.
        sql.AppendLine("	      (1,282,3,'RelNotaSaida11.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")
        sql.AppendLine("")
        sql.AppendLine("--INSERT TABELA LOCALRELATORIOMOSTRADO")
        ' Here the guard also includes Ds_LocalRelatorio, so one report number can have rows for
        ' several locations. Only the exact triple (user, report, location) prevents this insert.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 233 And Ds_LocalRelatorio = 'Recebimento')")
        ' These inserts come after the Relatorio inserts, so by this point each Cd_Relatorio used
        ' here (233, 251, 252, 280, 281, 282) has already been given its Relatorio row for
        ' Cd_PessoaUsuaria 1.
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        ' Ds_Relatorio holds the label text for this location; Ic_UtilizadoSistema01 is set to 1
        ' and Ic_UtilizadoSistema05 to 0.
        sql.AppendLine("           (1,233,'Recebimento','Recebiveis Cartões',1,0)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 251 And Ds_LocalRelatorio = 'FaturamentoNfceInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,251,'FaturamentoNfceInterno','Nfce agrupado por produto',1,0)")
        sql.AppendLine("")
        ' Reports 251 through 282 all share the location 'FaturamentoNfceInterno' and differ only
        ' in Cd_Relatorio and label, so each needs its own guarded insert.
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 252 And Ds_LocalRelatorio = 'FaturamentoNfceInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,252,'FaturamentoNfceInterno','Nfce agrupado por veiculo',1,0)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 280 And Ds_LocalRelatorio = 'FaturamentoNfceInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,280,'FaturamentoNfceInterno','Fatura',1,0)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 281 And Ds_LocalRelatorio = 'FaturamentoNfceInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,281,'FaturamentoNfceInterno','Produtos e serviços adquiridos',1,0)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 282 And Ds_LocalRelatorio = 'FaturamentoNfceInterno')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,282,'FaturamentoNfceInterno','Protocolo de entrega de Nfce',1,0)")

        sql.AppendLine("")
        ' This statement is not guarded, but it writes a constant, so running it again gives the
        ' same end state. It matches zero or more rows without raising an error.
        sql.AppendLine("UPDATE Relatorio")
        sql.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 32")
        ' Unlike the inserts, the filter has no Cd_PessoaUsuaria condition, so every Relatorio row
        ' with Cd_Relatorio 35 is updated, whatever its user.
        sql.AppendLine("WHERE  Cd_Relatorio = 35")

        sql.AppendLine("")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns DDL as one batch with no GO separators. Because of that, later statements in this
    ''' same string must not refer to the columns it adds, since SQL Server resolves column names on
    ''' existing tables when it compiles the whole batch.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1SQL() As String
        Dim sql As New StringBuilder

        ' ALTER COLUMN has no guard and runs on every execution; restating the same definition is
        ' harmless, but the statement fails if any existing Ds_Email value is longer than 50
        ' characters.
        sql.AppendLine("Alter table ClienteFidelidade")
        sql.AppendLine("Alter Column Ds_Email Varchar(50) NULL")

        sql.AppendLine("")
        ' The catalog check matches on TABLE_NAME and COLUMN_NAME only, with no TABLE_SCHEMA
        ' filter, so a column with the same name in a same-named table under any schema counts as
        ' already present.
        sql.AppendLine("If Not EXISTS(SELECT *")
        sql.AppendLine("      From INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("      Where TABLE_NAME = 'TerminalTEF'")
        sql.AppendLine("                    And COLUMN_NAME = 'Ds_OTP')")
        ' In SQL Server, a column added as NULL without a default is set to NULL in existing rows,
        ' so no data has to be supplied for rows already in TerminalTEF.
        sql.AppendLine("Alter table TerminalTEF")
        sql.AppendLine("Add Ds_OTP Varchar(50) NULL")

        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * ")
        sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("              WHERE  TABLE_NAME = 'IcmsStDoKardex' ")
        sql.AppendLine("                     AND  COLUMN_NAME = 'Vl_UnitarioSemIcmsSt')")
        sql.AppendLine("ALTER TABLE IcmsStDoKardex")
        ' DECIMAL(15,6) keeps 6 digits after the point and 9 before it, so the largest value is
        ' 999999999.999999. No NULL or NOT NULL is written, so nullability follows the
        ' connection's ANSI null default, and the column is nullable under the usual settings.
        sql.AppendLine("ADD Vl_UnitarioSemIcmsSt DECIMAL(15,6)")

        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * ")
        sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("              WHERE  TABLE_NAME = 'IcmsStDoEstoque' ")
        ' IcmsStDoEstoque gets three separate columns (Inicial, Entrada, Final), each with its own
        ' guard, so a partial earlier run only adds the ones still missing.
        sql.AppendLine("                     AND  COLUMN_NAME = 'Vl_UnitarioInicialSemIcmsSt')")
        sql.AppendLine("ALTER TABLE IcmsStDoEstoque")
        sql.AppendLine("ADD Vl_UnitarioInicialSemIcmsSt DECIMAL(15,6)")


        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * ")
        sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("              WHERE  TABLE_NAME = 'IcmsStDoEstoque' ")
        sql.AppendLine("                     AND  COLUMN_NAME = 'Vl_UnitarioEntradaSemIcmsSt')")
        sql.AppendLine("ALTER TABLE IcmsStDoEstoque")
        sql.AppendLine("ADD Vl_UnitarioEntradaSemIcmsSt DECIMAL(15,6)")


        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * ")
        sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("              WHERE  TABLE_NAME = 'IcmsStDoEstoque' ")
        sql.AppendLine("                     AND  COLUMN_NAME = 'Vl_UnitarioFinalSemIcmsSt')")
        sql.AppendLine("ALTER TABLE IcmsStDoEstoque")
        ' Same precision and scale as the other two IcmsStDoEstoque columns and the IcmsStDoKardex
        ' column, so values can move between them without rounding.
        sql.AppendLine("ADD Vl_UnitarioFinalSemIcmsSt DECIMAL(15,6)")


        sql.AppendLine("")
        ' The text ends with a blank line from the AppendLine above, so joining this string after
        ' another script still leaves a line break between statements.
        Return sql.ToString
    End Function

End Class
