' Builds T-SQL upgrade scripts as plain strings and returns them without running them. The 1535
' method seeds three report definitions and where they are shown, resets filter settings on two
' reports, adds nullable columns to the invoice tables and recalculates the seal-code sequencer.
' The 1537 method changes the type of one column in two synchronization tables. Almost every
' statement is preceded by an existence check, so running a script again on an already upgraded
' database adds no duplicate rows or columns. The two methods share no state and can be called in
' either order.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Collects every statement into one string with no GO separators, so the caller receives the
    ''' whole upgrade as a single batch. Each IF guards only the one statement that directly follows
    ''' it, so any new statement must sit right under its own guard. The LocalRelatorioMostrado rows
    ''' for reports 291 to 293 are appended after the Relatorio rows with the same codes.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1SQL() As String

        Dim _sql As New StringBuilder()

        ' The guard looks only at the user and report code pair. If report 291 already exists for
        ' user 1, the insert is skipped even when its stored values differ, so this never updates
        ' an existing definition.
        _sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 291)")
        _sql.AppendLine("INSERT INTO Relatorio")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Cd_FiltroRelatorio")
        _sql.AppendLine("           ,Nm_ArquivoRelatorio")
        _sql.AppendLine("           ,Ds_Agrupamento")
        _sql.AppendLine("           ,Ds_Aplicacao")
        _sql.AppendLine("           ,Ic_Ativo")
        _sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        _sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        _sql.AppendLine("           ,Ic_ExigirSincronizacao")
        _sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        _sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        _sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        _sql.AppendLine("VALUES")
        ' Values map to the 13 columns in order: user 1, report 291, filter 3, the .rpt file,
        ' grouping '-', Ds_Aplicacao NULL, active 1, No_ExecutarAntesChamadaRelatorio 0, then NULL
        ' for both flags, then the disabled, mandatory and not-assigned filter fields. The
        ' disabled list is comma separated.
        _sql.AppendLine("	      (1,291,3,'RelReceita01.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial','CdContaAReceberFinal')")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 292)")
        _sql.AppendLine("INSERT INTO Relatorio")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Cd_FiltroRelatorio")
        _sql.AppendLine("           ,Nm_ArquivoRelatorio")
        _sql.AppendLine("           ,Ds_Agrupamento")
        _sql.AppendLine("           ,Ds_Aplicacao")
        _sql.AppendLine("           ,Ic_Ativo")
        _sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        _sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        _sql.AppendLine("           ,Ic_ExigirSincronizacao")
        _sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        _sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        _sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        _sql.AppendLine("VALUES")
        ' Matches report 291 except for the file name and the NULL final column, so
        ' CdContaAReceberFinal is still disabled here but is not excluded from parameter
        ' assignment.
        _sql.AppendLine("	      (1,292,3,'RelCupomFiscal25.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 293)")
        _sql.AppendLine("INSERT INTO Relatorio")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Cd_FiltroRelatorio")
        _sql.AppendLine("           ,Nm_ArquivoRelatorio")
        _sql.AppendLine("           ,Ds_Agrupamento")
        _sql.AppendLine("           ,Ds_Aplicacao")
        _sql.AppendLine("           ,Ic_Ativo")
        _sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        _sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        _sql.AppendLine("           ,Ic_ExigirSincronizacao")
        _sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        _sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        _sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("	      (1,293,3,'RelCupomFiscal43.rpt','-',NULL,1,0,NULL,NULL,'CdContaAReceberInicial,CdContaAReceberFinal','CdContaAReceberInicial',NULL)")

        _sql.AppendLine("")
        ' This guard checks user, report and location together, so one report can be listed at
        ' several locations. Reports 63, 292 and 293 all end up under 'FaturamentoCupomInterno'.
        _sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 63 And Ds_LocalRelatorio = 'FaturamentoCupomInterno')")
        _sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Ds_LocalRelatorio")
        _sql.AppendLine("           ,Ds_Relatorio")
        _sql.AppendLine("           ,Ic_UtilizadoSistema01")
        _sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sql.AppendLine("VALUES")
        ' The last two values set Ic_UtilizadoSistema01 to 1 and Ic_UtilizadoSistema05 to 0, the
        ' same as in every other location row in this script.
        _sql.AppendLine("           (1,63,'FaturamentoCupomInterno','Protocolo de entrega de cupons',1,0)")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 285 And Ds_LocalRelatorio = 'Folha De Pagamento')")
        _sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Ds_LocalRelatorio")
        _sql.AppendLine("           ,Ds_Relatorio")
        _sql.AppendLine("           ,Ic_UtilizadoSistema01")
        _sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (1,285,'Folha De Pagamento','Folha de pagamento por ano e mes de referencia',1,0)")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 291 And Ds_LocalRelatorio = 'FaturamentoOutrasReceitasInterno')")
        _sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Ds_LocalRelatorio")
        _sql.AppendLine("           ,Ds_Relatorio")
        _sql.AppendLine("           ,Ic_UtilizadoSistema01")
        _sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sql.AppendLine("VALUES")
        ' Report 291 is the only one of the three new reports that is placed under
        ' 'FaturamentoOutrasReceitasInterno' and not the coupon location.
        _sql.AppendLine("           (1,291,'FaturamentoOutrasReceitasInterno','Fatura',1,0)")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 292 And Ds_LocalRelatorio = 'FaturamentoCupomInterno')")
        _sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Ds_LocalRelatorio")
        _sql.AppendLine("           ,Ds_Relatorio")
        _sql.AppendLine("           ,Ic_UtilizadoSistema01")
        _sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (1,292,'FaturamentoCupomInterno','Fatura',1,0)")

        _sql.AppendLine("")
        _sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 293 And Ds_LocalRelatorio = 'FaturamentoCupomInterno')")
        _sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Relatorio")
        _sql.AppendLine("           ,Ds_LocalRelatorio")
        _sql.AppendLine("           ,Ds_Relatorio")
        _sql.AppendLine("           ,Ic_UtilizadoSistema01")
        _sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (1,293,'FaturamentoCupomInterno','Relacao de cupons com valor burto e desconto',1,0)")

        _sql.AppendLine("")
        ' No guard and no user filter. Every run clears both filter lists on report 285 for all
        ' users, which matches the 285 location row inserted above. Running it again yields the
        ' same state.
        _sql.AppendLine("UPDATE Relatorio")
        _sql.AppendLine("SET    Ds_CamposFiltrosObrigatorio = NULL,")
        _sql.AppendLine("       Ds_CampoFiltroNaoAtribuirParametro = NULL")
        _sql.AppendLine("WHERE  Cd_Relatorio = 285")

        _sql.AppendLine("")
        ' Each new column is declared NULL, so existing NotaSaida rows get NULL and no default is
        ' needed. The Varchar(44) width is fixed here.
        _sql.AppendLine("If Not Exists(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
        _sql.AppendLine("              WHERE TABLE_NAME = 'NotaSaida' And COLUMN_NAME  = 'Ds_ChaveDaNotaSubstituta')")
        _sql.AppendLine("Alter Table NotaSaida")
        _sql.AppendLine("Add Ds_ChaveDaNotaSubstituta Varchar(44) NULL")

        _sql.AppendLine("")
        ' The three NotaEntrada columns are checked one at a time, so a database that already has
        ' some of them gets only the missing ones.
        _sql.AppendLine("If Not Exists(SELECT * ")
        _sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS")
        _sql.AppendLine("			  WHERE  TABLE_NAME = 'NotaEntrada'")
        _sql.AppendLine("			         AND COLUMN_NAME = 'No_StatusNFe')")
        _sql.AppendLine("ALTER TABLE NotaEntrada")
        _sql.AppendLine("ADD No_StatusNFe Int NULL")

        _sql.AppendLine("")
        _sql.AppendLine("If Not Exists(SELECT * ")
        _sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS")
        _sql.AppendLine("			  WHERE  TABLE_NAME = 'NotaEntrada'")
        _sql.AppendLine("			         AND COLUMN_NAME = 'Ds_ProtocoloNfe')")
        _sql.AppendLine("ALTER TABLE NotaEntrada")
        _sql.AppendLine("ADD Ds_ProtocoloNfe varchar(30) NULL")

        _sql.AppendLine("")
        _sql.AppendLine("If Not Exists(SELECT * ")
        _sql.AppendLine("              FROM   INFORMATION_SCHEMA.COLUMNS")
        _sql.AppendLine("			  WHERE  TABLE_NAME = 'NotaEntrada'")
        _sql.AppendLine("			         AND COLUMN_NAME = 'Ds_ProtocoloCancelamento')")
        _sql.AppendLine("ALTER TABLE NotaEntrada")
        _sql.AppendLine("ADD Ds_ProtocoloCancelamento Varchar(30) NULL")

        _sql.AppendLine("")
        ' This update is unconditional and matches report 139 for every user. It forces the report
        ' active and sets No_ExecutarAntesChamadaRelatorio to 128 each time it runs.
        _sql.AppendLine("UPDATE Relatorio")
        _sql.AppendLine("SET    Ic_Ativo = 1,")
        _sql.AppendLine("       No_ExecutarAntesChamadaRelatorio = 128")
        _sql.AppendLine("WHERE  Cd_Relatorio = 139")

        _sql.AppendLine("")
        ' This block and the next one are complementary: exactly one of them acts. The sequencer
        ' is set to the highest Cd_LacreBomba plus one, even when that is lower than the stored
        ' value. For example, if the codes go up to 57 the value becomes 58, and an empty
        ' LacreBomba gives IsNull(NULL,0)+1 = 1.
        _sql.AppendLine("If Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_LacreBomba')")
        _sql.AppendLine("UpDate SequenciadorGeral")
        _sql.AppendLine("Set    No_Sequencial   = (Select IsNull(Max(Cd_LacreBomba),0) + 1 From   LacreBomba)")
        _sql.AppendLine("Where  Nm_Atributo = 'Cd_LacreBomba'")

        _sql.AppendLine("")
        ' This runs only when the update above found no row. It seeds the counter with the same
        ' max+1 expression and sets Ic_Sincronizado, No_Atualizacao and No_BDFezAtualizacao to 1.
        _sql.AppendLine("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_LacreBomba')")
        _sql.AppendLine("INSERT INTO SequenciadorGeral")
        _sql.AppendLine("           (Nm_Atributo")
        _sql.AppendLine("           ,No_Sequencial")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_Atualizacao")
        _sql.AppendLine("           ,No_BDFezAtualizacao)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           ('Cd_LacreBomba'")
        _sql.AppendLine("           ,(Select IsNull(Max(Cd_LacreBomba),0) + 1 From   LacreBomba)")
        _sql.AppendLine("           ,1")
        _sql.AppendLine("           ,1")
        _sql.AppendLine("           ,1)")

        _sql.AppendLine("")

        ' The string ends with an empty line from the final AppendLine, so the last statement is
        ' followed by a line break.
        Return _sql.ToString

    End Function

    ''' <summary>
    ''' These guards use If Exists, which is the reverse of the 1535 guards. A database lacking
    ''' Nm_UsuarioDB in either table is left alone instead of failing. ALTER COLUMN rewrites both
    ''' type and nullability, so existing values longer than 50 characters make SQL Server reject
    ''' the change.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1SQL() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("If Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Sincronizacao' And COLUMN_NAME = 'Nm_UsuarioDB')")
        _sql.AppendLine("ALTER TABLE Sincronizacao")
        _sql.AppendLine("ALTER COLUMN Nm_UsuarioDB Varchar(50) NULL")

        _sql.AppendLine("")
        ' LogSincronizacao gets the same definition as Sincronizacao so the two Nm_UsuarioDB
        ' columns keep the same type. Each table is checked on its own, so one can be changed
        ' while the other lacks the column.
        _sql.AppendLine("If Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LogSincronizacao' And COLUMN_NAME = 'Nm_UsuarioDB')")
        _sql.AppendLine("ALTER TABLE LogSincronizacao")
        _sql.AppendLine("ALTER COLUMN Nm_UsuarioDB Varchar(50) NULL")

        _sql.AppendLine("")

        Return _sql.ToString

    End Function

End Class
