' Builds SQL Server migration scripts as plain text for schema versions 1.5.14, 1.5.16 and 1.5.19,
' with each version split into numbered parts. Each Friend Shared function fills its own
' StringBuilder one statement line at a time and returns the whole text; none of them opens a
' connection or runs anything, and they share no state. Most statements sit behind an IF NOT
' EXISTS test, so a rerun skips rows and columns already present. The fixed-value UPDATEs, the
' foreign key additions and the login script are the exceptions. Only the 1.5.16 part 2 function
' takes input: the database name it switches into.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualização da estrutura do banco de dados para a versão 1.5.14"
    ''' <summary>
    ''' Returns three kinds of guarded inserts. First comes filter row 43. Next come report rows 264
    ''' and 275 for Cd_PessoaUsuaria 1. Last come three LocalRelatorioMostrado rows that place
    ''' reports 264, 275 and 89 in screen locations. Each insert checks its own key first, so
    ''' running the script twice leaves one copy of each row.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2SQL() As String

        ' Every AppendLine ends its text with a newline, and T-SQL needs only whitespace between
        ' statements. The returned text can therefore hold many statements with no semicolons.
        Dim SQLLinha As New StringBuilder

        ' A T-SQL IF with no BEGIN/END governs only the single statement after it. Each guard here
        ' therefore covers exactly one INSERT, and a new statement added below a guard would run
        ' unconditionally.
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 43)")
        SQLLinha.AppendLine("INSERT INTO FiltroRelatorio")
        SQLLinha.AppendLine("           (Cd_FiltroRelatorio")
        SQLLinha.AppendLine("           ,Nm_FiltroRelatorio")
        SQLLinha.AppendLine("           ,Ds_FiltroRelatorio)")
        ' Filter 43 is inserted before the report rows so that the filter already exists when
        ' report 264 names Cd_FiltroRelatorio 43 in its values.
        SQLLinha.AppendLine("VALUES (43,'DataInicialEFinalClienteRecebimentoContaOuVenda','Data inicial e final,Clíente, recebimento de conta ou venda')")
        ' The line begins with two dashes, so SQL Server treats it as a comment and it has no
        ' effect on execution.
        SQLLinha.AppendLine("------------------------------------------------------------------------------------------------------------------------------------------------")
        SQLLinha.AppendLine("")
        ' The existence test uses the pair Cd_PessoaUsuaria and Cd_Relatorio, the same two values
        ' that lead the VALUES list. A report already present for user 1 is left untouched, even
        ' if its other columns differ from these values.
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 264)")
        SQLLinha.AppendLine("INSERT INTO Relatorio")
        SQLLinha.AppendLine("           (Cd_PessoaUsuaria")
        SQLLinha.AppendLine("           ,Cd_Relatorio")
        SQLLinha.AppendLine("           ,Cd_FiltroRelatorio")
        SQLLinha.AppendLine("           ,Nm_ArquivoRelatorio")
        SQLLinha.AppendLine("           ,Ds_Agrupamento")
        SQLLinha.AppendLine("           ,Ds_Aplicacao")
        SQLLinha.AppendLine("           ,Ic_Ativo")
        SQLLinha.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        SQLLinha.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        SQLLinha.AppendLine("           ,Ic_ExigirSincronizacao")
        SQLLinha.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        SQLLinha.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        SQLLinha.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        SQLLinha.AppendLine("VALUES")
        ' The values map by position onto the thirteen columns listed above. Tracing it through:
        ' user 1, report 264, filter 43, file RelRecebimento11C.rpt, grouping Caixa, Ds_Aplicacao
        ' NULL, Ic_Ativo 1, No_ExecutarAntesChamadaRelatorio 0, then three NULLs,
        ' Ds_CamposFiltrosObrigatorio 'DtInicial,DtFinal', and a final NULL for
        ' Ds_CampoFiltroNaoAtribuirParametro. A column added to the list needs a value at the same
        ' position.
        SQLLinha.AppendLine("	      (1,264,43,'RelRecebimento11C.rpt', 'Caixa',NULL,1,0,NULL,NULL,NULL,'DtInicial,DtFinal',NULL)")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 275)")
        SQLLinha.AppendLine("INSERT INTO Relatorio")
        SQLLinha.AppendLine("           (Cd_PessoaUsuaria")
        SQLLinha.AppendLine("           ,Cd_Relatorio")
        SQLLinha.AppendLine("           ,Cd_FiltroRelatorio")
        SQLLinha.AppendLine("           ,Nm_ArquivoRelatorio")
        SQLLinha.AppendLine("           ,Ds_Agrupamento")
        SQLLinha.AppendLine("           ,Ds_Aplicacao")
        SQLLinha.AppendLine("           ,Ic_Ativo")
        SQLLinha.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        SQLLinha.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        SQLLinha.AppendLine("           ,Ic_ExigirSincronizacao")
        SQLLinha.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        SQLLinha.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        SQLLinha.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
        SQLLinha.AppendLine("VALUES")
        ' The layout matches report 264, except that this report uses filter 1 and grouping '-'.
        ' It also requires the same two date fields, DtInicial and DtFinal.
        SQLLinha.AppendLine("	      (1,275,1,'RelResgateFidelidadeAdministradora04.rpt', '-',NULL,1,0,NULL,NULL,NULL,'DtInicial,DtFinal',NULL)")
        SQLLinha.AppendLine("")
        ' The key for these rows adds Ds_LocalRelatorio to user and report. One report can
        ' therefore be shown in several locations, and only the exact location named here is
        ' checked.
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 264 And Ds_LocalRelatorio = 'Recebimento')")
        SQLLinha.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQLLinha.AppendLine("           (Cd_PessoaUsuaria")
        SQLLinha.AppendLine("           ,Cd_Relatorio")
        SQLLinha.AppendLine("           ,Ds_LocalRelatorio")
        SQLLinha.AppendLine("           ,Ds_Relatorio")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema01")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQLLinha.AppendLine("VALUES")
        ' The last two values fill Ic_UtilizadoSistema01 with 1 and Ic_UtilizadoSistema05 with 0.
        ' The same pair is used in all three location inserts of this script.
        SQLLinha.AppendLine("           (1,264,'Recebimento','Recebimentos de contas (TODOS), por período de recebimento',1,0)")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 275 And Ds_LocalRelatorio = 'Transacao Beblue')")
        SQLLinha.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQLLinha.AppendLine("           (Cd_PessoaUsuaria")
        SQLLinha.AppendLine("           ,Cd_Relatorio")
        SQLLinha.AppendLine("           ,Ds_LocalRelatorio")
        SQLLinha.AppendLine("           ,Ds_Relatorio")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema01")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQLLinha.AppendLine("VALUES")
        SQLLinha.AppendLine("           (1,275,'Transacao Beblue','Resgate cashback beblue',1,0)")
        SQLLinha.AppendLine("")
        ' Report 89 is not inserted in this script, so this location row relies on report 89
        ' already being in Relatorio. Part 3 then moves that report onto filter 28.
        SQLLinha.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 89 And Ds_LocalRelatorio = 'ClienteInterno')")
        SQLLinha.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQLLinha.AppendLine("           (Cd_PessoaUsuaria")
        SQLLinha.AppendLine("           ,Cd_Relatorio")
        SQLLinha.AppendLine("           ,Ds_LocalRelatorio")
        SQLLinha.AppendLine("           ,Ds_Relatorio")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema01")
        SQLLinha.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQLLinha.AppendLine("VALUES")
        SQLLinha.AppendLine("           (1,89,'ClienteInterno','Veículo (TODOS)',1,0)")
        SQLLinha.AppendLine("")

        ' The text ends with an empty line and no trailing statement. The caller receives the
        ' statements in exactly the order they were appended.
        Return SQLLinha.ToString

    End Function

    ''' <summary>
    ''' Returns unguarded UPDATEs that adjust existing report, location and filter rows. Each one
    ''' sets fixed values or copies a column within the same row, so running it again produces the
    ''' same data. An UPDATE whose WHERE matches no row changes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3SQL() As String

        Dim SQLLinha As New StringBuilder

        ' Report 89 moves to filter 28. The same four fields are listed both as disabled and as
        ' not passed as parameters, so the dates and the two sale flags are neither editable nor
        ' sent to the report.
        SQLLinha.AppendLine("UPDATE	Relatorio")
        SQLLinha.AppendLine("SET	Cd_FiltroRelatorio = 28,")
        SQLLinha.AppendLine("        Ds_Agrupamento = 'Cliente',")
        SQLLinha.AppendLine("        Ds_CamposFiltrosDesabilitar = 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo',")
        SQLLinha.AppendLine("        Ds_CampoFiltroNaoAtribuirParametro = 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo'  ")
        SQLLinha.AppendLine("WHERE   Cd_Relatorio = 89")
        SQLLinha.AppendLine("")
        ' Reports 255 and 98 receive the same filter and required date fields that part 2 gave
        ' report 264. Filter 43 is the row that part 2 inserts.
        SQLLinha.AppendLine("UPDATE Relatorio")
        SQLLinha.AppendLine("SET    Cd_FiltroRelatorio = 43,")
        SQLLinha.AppendLine("       Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        SQLLinha.AppendLine("WHERE  Cd_Relatorio = 255")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("UPDATE Relatorio")
        SQLLinha.AppendLine("SET    Cd_FiltroRelatorio = 43,")
        SQLLinha.AppendLine("       Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        SQLLinha.AppendLine("WHERE  Cd_Relatorio = 98")
        SQLLinha.AppendLine("")
        ' For these eleven reports, the list of fields withheld from the report parameters is
        ' copied from the disabled-fields list of the same row. A report whose disabled list is
        ' NULL therefore ends with NULL here too.
        SQLLinha.AppendLine("UPDATE	Relatorio")
        SQLLinha.AppendLine("SET     Ds_CampoFiltroNaoAtribuirParametro = Ds_CamposFiltrosDesabilitar")
        SQLLinha.AppendLine("WHERE   Cd_Relatorio IN(108,140,166,167,168,169,174,218,225,265,266)")
        SQLLinha.AppendLine("")
        ' Report 229 is changed by two separate statements. Their order does not matter, because
        ' each sets a different column to a fixed value.
        SQLLinha.AppendLine("UPDATE	Relatorio")
        SQLLinha.AppendLine("SET     Ds_CamposFiltrosObrigatorio = NULL")
        SQLLinha.AppendLine("WHERE   Cd_Relatorio = 229")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("UPDATE	Relatorio")
        SQLLinha.AppendLine("SET     Ds_CampoFiltroNaoAtribuirParametro = 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo'")
        SQLLinha.AppendLine("WHERE   Cd_Relatorio = 229")
        SQLLinha.AppendLine("")
        ' This statement has both a report and a location condition, so only the 'Conta a receber'
        ' placement of report 108 is renamed.
        SQLLinha.AppendLine("UPDATE  LocalRelatorioMostrado")
        SQLLinha.AppendLine("SET     Ds_Relatorio = 'Contas a receber liquidada'")
        SQLLinha.AppendLine("WHERE   Cd_Relatorio = 108")
        SQLLinha.AppendLine("        And Ds_LocalRelatorio = 'Conta a receber'")
        ' There is no blank line before this UPDATE, but the newline is enough to separate the
        ' statements. It has no Ds_LocalRelatorio condition, so every location row of report 255
        ' gets the new description. That description is the same text part 2 gives report 264.
        SQLLinha.AppendLine("UPDATE LocalRelatorioMostrado")
        SQLLinha.AppendLine("SET    Ds_Relatorio = 'Recebimentos de contas (TODOS), por período de recebimento'")
        SQLLinha.AppendLine("WHERE  Cd_Relatorio = 255")
        SQLLinha.AppendLine("")
        ' Renames filter 28, which report 89 was pointed at above. Both the name and the
        ' description change to refer to client, date range and settled or credit sales.
        SQLLinha.AppendLine("Update	FiltroRelatorio")
        SQLLinha.AppendLine("set	Nm_FiltroRelatorio = 'DataInicialEFinalClienteVendaAcertadaOuAPrazo',")
        SQLLinha.AppendLine("        Ds_FiltroRelatorio = 'Data inicial e final, cliente, venda acertada ou a prazo'")
        SQLLinha.AppendLine("where   Cd_FiltroRelatorio = 28")

        Return SQLLinha.ToString

    End Function

#End Region

#Region "Atualização da estrutura do banco de dados para a versão 1.5.16"
    ''' <summary>
    ''' Returns ten guarded column additions on NaturezaProduto, all Varchar(4) NULL and in
    ''' Estadual/Interestadual pairs. Because the columns are nullable, existing rows need no
    ''' default value and simply hold NULL.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1SQL() As String

        Dim SQLLinha As New StringBuilder

        ' The INFORMATION_SCHEMA.COLUMNS test matches on table and column name only, without a
        ' schema. A column of that name in a same-named table under another schema would also make
        ' the check skip the ALTER.
        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPOutrasSaidasNaoEspecificadasEstadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        ' The added column's name must be the same string as the COLUMN_NAME in the test above. If
        ' the two differ, the check never finds the column and every rerun tries to add it again.
        SQLLinha.AppendLine("Add Cd_CFOPOutrasSaidasNaoEspecificadasEstadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual  Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPRetornoDeMercadoriaEstadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPRetornoDeMercadoriaEstadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPRetornoDeMercadoriaInterestadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPRetornoDeMercadoriaInterestadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPSubstituicaoEmGarantiaEstadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPSubstituicaoEmGarantiaEstadual Varchar(4) NULL")

        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists (Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'NaturezaProduto' And COLUMN_NAME = 'Cd_CFOPSubstituicaoEmGarantiaInterestadual')")
        SQLLinha.AppendLine("Alter Table NaturezaProduto")
        SQLLinha.AppendLine("Add Cd_CFOPSubstituicaoEmGarantiaInterestadual Varchar(4) NULL")

        SQLLinha.AppendLine("")
        Return SQLLinha.ToString

    End Function

    ''' <summary>
    ''' Returns a script that creates the server login sPortalCliente, adds it as a user of the
    ''' database named by NmBanco, and places that user in seven fixed database roles. It also adds
    ''' the login sValor5 to the sysadmin server role. Nothing checks for an existing login or user,
    ''' so a second run makes CREATE LOGIN and CREATE USER raise errors. A Nothing NmBanco makes the
    ''' Trim call throw a NullReferenceException before any text is returned.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte2SQL(NmBanco As String) As String

        Dim SQLLinha As New StringBuilder
        ' The script starts in master, where server-level objects such as logins and server role
        ' memberships are managed.
        SQLLinha.AppendLine("USE [master]")
        SQLLinha.AppendLine("")
        ' CHECK_POLICY and CHECK_EXPIRATION are OFF, so the server applies neither its password
        ' policy nor password expiry to this login.
        SQLLinha.AppendLine("CREATE LOGIN sPortalCliente WITH PASSWORD=N'SENHA_PORTAL_AQUI', DEFAULT_DATABASE=master, CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF")
        SQLLinha.AppendLine("")
        ' This call acts on the login sValor5, not on the login created above. It requires that
        ' sValor5 already exists on the server.
        SQLLinha.AppendLine("EXEC sys.sp_addsrvrolemember @loginame = N'sValor5', @rolename = N'sysadmin'")
        SQLLinha.AppendLine("")
        ' Trim drops surrounding spaces, and doubling each closing bracket keeps the name inside
        ' the [ ] delimiters. For example, 'Loja]A ' becomes USE [Loja]]A]. Append is used here
        ' because the line is finished by the empty AppendLine that follows.
        SQLLinha.Append("USE [").Append(NmBanco.Trim.Replace("]", "]]")).Append("]")
        SQLLinha.AppendLine("")
        ' Database users are created in the current database, which is why the USE above must come
        ' first. Without it, the user and its role memberships would land in master.
        SQLLinha.AppendLine("CREATE USER sPortalCliente FOR LOGIN sPortalCliente")
        ' sp_addrolemember takes the role name first and the member second. It requires the user
        ' created just above to exist in the same database.
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_accessadmin', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_backupoperator', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_owner', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_datawriter', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_securityadmin', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_datareader', N'sPortalCliente'")
        SQLLinha.AppendLine("EXEC sp_addrolemember N'db_ddladmin', N'sPortalCliente'")

        Return SQLLinha.ToString

    End Function

#End Region

#Region "Atualização da estrutura do banco de dados para a versão 1.5.19"


    ''' <summary>
    ''' Returns the column additions and foreign keys for ParametroSpedPisCofins. Seventeen nullable
    ''' varchar(30) account-identifier columns and one bit column, Ic_Sincronizado, are added, each
    ''' behind its own existence test. Each of the seventeen account columns is then tied to
    ''' ContaContabil.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1SQL() As String

        Dim SQLLinha As New Text.StringBuilder

        ' Each guard adds one column and is skipped once that column exists. This part can
        ' therefore be rerun for the column additions even after a partial earlier run.
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilA170')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add	Ds_IdentificacaoContaContabilA170 varchar(30) NULL")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC381')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC381 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC385')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC385 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC481')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC481 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC485')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC485 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC501')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC501 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilC505')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilC505 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilD501')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilD501 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilD505')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilD505 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilF550')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilF550 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilM400')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilM400 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilM410')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilM410 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilM800')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilM800 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilM810')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilM810 varchar(30) NULL")
        SQLLinha.AppendLine("")
        ' Ic_Sincronizado is the only bit column in this block, and it receives no foreign key
        ' below.
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ic_Sincronizado')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ic_Sincronizado bit NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilD101')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilD101 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilD105')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilD105 varchar(30) NULL")
        SQLLinha.AppendLine("")
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroSpedPisCofins' And COLUMN_NAME = 'Ds_IdentificacaoContaContabilD100')")
        SQLLinha.AppendLine("Alter Table ParametroSpedPisCofins")
        SQLLinha.AppendLine("Add  Ds_IdentificacaoContaContabilD100 varchar(30) NULL")
        SQLLinha.AppendLine("")

        ' Unlike the column blocks, these ALTER statements carry no existence test. Each
        ' constraint is unnamed, so SQL Server generates its name. ContaContabil must have a
        ' primary key or unique constraint on (Cd_PessoaUsuaria, Ds_IdentificacaoContaContabil),
        ' or the ADD fails.
        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        ' The key pairs Cd_PessoaUsuaria with the account column. A row may then name only an
        ' account that exists for the same Cd_PessoaUsuaria. When the account column is NULL, the
        ' composite key is not checked, so the new nullable columns accept existing rows.
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilA170) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC381) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC385) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC481) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC485) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC501) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilC505) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD501) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD505) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilF550) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilM400) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilM410) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilM800) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilM810) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD101) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD105) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        SQLLinha.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        SQLLinha.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD100) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        SQLLinha.AppendLine("")

        ' The foreign key statements follow all the column additions. Every referenced column is
        ' thus added in the text before any constraint names it.
        Return SQLLinha.ToString()
    End Function

    ''' <summary>
    ''' Returns one guarded statement that adds the nullable bit column Ic_TransacaoTEF to
    ''' Recebimento. Existing rows hold NULL in it, and a rerun skips the ALTER once the column
    ''' exists.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2SQL() As String

        Dim SQLLinha As New Text.StringBuilder

        ' The guard and the ALTER name the same table and column, which keeps this part
        ' repeatable.
        SQLLinha.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Recebimento' And COLUMN_NAME = 'Ic_TransacaoTEF')")
        SQLLinha.AppendLine("Alter Table Recebimento")
        SQLLinha.AppendLine("Add   Ic_TransacaoTEF bit NULL")

        Return SQLLinha.ToString()
    End Function

#End Region

End Class
