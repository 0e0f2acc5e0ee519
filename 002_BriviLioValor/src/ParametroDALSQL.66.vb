' Builds plain T-SQL upgrade scripts that add columns, indexes, foreign keys, report filters,
' reports and the places where reports are shown. Each shared function fills its own StringBuilder
' line by line and returns the text. The functions share no state, so the caller decides when each
' script runs and in what order. Most statements sit behind an If Not Exists check against
' INFORMATION_SCHEMA.COLUMNS, SYS.SYSINDEXES or the target table, so a rerun skips work already
' done. The report inserts read EmpresaUsuaria and add one row for each company that does not have
' it yet.
Partial Friend Class ParametroDALSQL

#Region "AtualizarEstruturaDoBanco"

#Region "Para versão 1.6.39"
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        ' A T-SQL If without Begin/End governs only the single statement after it, so this check
        ' covers just the ALTER TABLE below. Each new guarded statement needs its own check
        ' directly in front of it; the blank line appended afterwards neither ends nor widens the
        ' guard.
        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'InventarioDeEstoque' And COLUMN_NAME ='Ds_InventarioDeEstoque')")

        codigoSQL.AppendLine("ALTER TABLE InventarioDeEstoque")
        ' The three new columns are nullable with no default, so rows already in
        ' InventarioDeEstoque simply get NULL in them.
        codigoSQL.AppendLine("ADD Ds_InventarioDeEstoque Varchar(100)  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'InventarioDeEstoque' And COLUMN_NAME ='Cd_FuncionarioContagem')")

        codigoSQL.AppendLine("ALTER TABLE InventarioDeEstoque")
        codigoSQL.AppendLine("ADD Cd_FuncionarioContagem int  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'InventarioDeEstoque' And COLUMN_NAME ='Cd_FuncionarioAjuste')")

        codigoSQL.AppendLine("ALTER TABLE InventarioDeEstoque")
        codigoSQL.AppendLine("ADD Cd_FuncionarioAjuste int  NULL")
        codigoSQL.AppendLine("")

        ' SYS.SYSINDEXES is searched by index name only, so an index with this name on any table
        ' satisfies the check and the CREATE INDEX is skipped.
        codigoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2InventarioDeEstoque')")
        ' The index leads with Cd_PessoaUsuaria and then the employee column, the same column pair
        ' that the foreign key below uses.
        codigoSQL.AppendLine("CREATE INDEX XIF2InventarioDeEstoque ON InventarioDeEstoque( ")
        codigoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        codigoSQL.AppendLine("	Cd_FuncionarioContagem  ASC)")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF3InventarioDeEstoque')")
        codigoSQL.AppendLine("CREATE INDEX XIF3InventarioDeEstoque ON InventarioDeEstoque( ")
        codigoSQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        codigoSQL.AppendLine("	Cd_FuncionarioAjuste  ASC)")
        codigoSQL.AppendLine("")

        ' These two foreign keys have no existence check, so they run on every execution of the
        ' script. They reference Cd_FuncionarioContagem and Cd_FuncionarioAjuste, which only exist
        ' because of the ALTER TABLE statements earlier in this method. Because the key is
        ' composite, an employee code is only accepted if it belongs to the same Cd_PessoaUsuaria
        ' in Funcionario. A row whose employee column is NULL is not checked.
        codigoSQL.AppendLine("ALTER TABLE InventarioDeEstoque")
        codigoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_FuncionarioContagem) REFERENCES Funcionario(Cd_PessoaUsuaria,Cd_Funcionario)")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("ALTER TABLE InventarioDeEstoque")
        codigoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_FuncionarioAjuste) REFERENCES Funcionario(Cd_PessoaUsuaria,Cd_Funcionario)")
        codigoSQL.AppendLine("")


        ' Returns a single script in which statements are separated only by line breaks; no GO
        ' separators are added.
        Return codigoSQL.ToString
    End Function
#End Region

#Region "Para versão 1.6.40"
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        ' Not guarded. Running it again leaves the column with the same definition, but the change
        ' fails if any stored serial is longer than 40 characters.
        codigoSQL.AppendLine("ALTER TABLE TerminalTEF")
        codigoSQL.AppendLine("ALTER COLUMN Ds_SerialTerminalTEF Varchar(40) NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'TerminalTEF' And COLUMN_NAME ='No_TipoApiTEF')")

        codigoSQL.AppendLine("ALTER TABLE TerminalTEF")
        ' Because the column is NOT NULL, the Default 1 is what fills it for rows that already
        ' exist. Without the default, adding it to a non-empty TerminalTEF would fail.
        codigoSQL.AppendLine("ADD No_TipoApiTEF integer NOT NULL Default 1")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='Ds_ServidorSitef')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        ' The ParametroTerminalTEF additions below are all nullable, so existing parameter rows
        ' stay valid with NULL values until they are filled in.
        codigoSQL.AppendLine("ADD Ds_ServidorSitef     varchar(100)  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='Qt_TempoMaximoMinutosMostrarAbastecimento')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        codigoSQL.AppendLine("ADD Qt_TempoMaximoMinutosMostrarAbastecimento integer  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='Qt_MaximaDeParcelas')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        codigoSQL.AppendLine("ADD Qt_MaximaDeParcelas  integer  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='No_TipoParcelamento')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        codigoSQL.AppendLine("ADD No_TipoParcelamento  integer  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='No_TipoRecebimentoAceito')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        codigoSQL.AppendLine("ADD No_TipoRecebimentoAceito integer  NULL")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroTerminalTEF' And COLUMN_NAME ='Ds_Loja')")

        codigoSQL.AppendLine("ALTER TABLE ParametroTerminalTEF")
        codigoSQL.AppendLine("ADD Ds_Loja varchar(20)  NULL")
        codigoSQL.AppendLine("")

        ' The flag is added as a nullable Bit, so existing ConBan rows read NULL rather than 0
        ' until a value is set.
        codigoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='ConBan' And COLUMN_NAME = 'Ic_UtilizaExtratoArquivoOFX')")

        codigoSQL.AppendLine("ALTER TABLE ConBan")
        codigoSQL.AppendLine("ADD Ic_UtilizaExtratoArquivoOFX Bit NULL")
        codigoSQL.AppendLine("")

        Return codigoSQL.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        ' A unique index allows only one row per Ds_IdentificadorTerminalTEF value, and in SQL
        ' Server that includes a single NULL. If duplicates already exist, the CREATE fails and
        ' the index is not built.
        codigoSQL.AppendLine("If NOT EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XAK1TerminalTEF')")
        codigoSQL.AppendLine("CREATE UNIQUE INDEX XAK1TerminalTEF")
        codigoSQL.AppendLine("ON TerminalTEF(Ds_IdentificadorTerminalTEF)")
        codigoSQL.AppendLine("")

        Return codigoSQL.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        ' Both filter rows are added with fixed codes 47 and 48. Each is guarded by its own code,
        ' so a rerun leaves an existing row untouched even if its name or description differ.
        codigoSQL.AppendLine("If Not Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 47)")
        codigoSQL.AppendLine("INSERT INTO FiltroRelatorio")
        codigoSQL.AppendLine("           (Cd_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Nm_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Ds_FiltroRelatorio)")
        codigoSQL.AppendLine("VALUES (47,'DataInicialFinalESituacaoConta','Data inicial, data final e situacao da conta')")
        codigoSQL.AppendLine("")

        codigoSQL.AppendLine("If Not Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 48)")
        codigoSQL.AppendLine("INSERT INTO FiltroRelatorio")
        codigoSQL.AppendLine("           (Cd_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Nm_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Ds_FiltroRelatorio)")
        codigoSQL.AppendLine("VALUES (48,'HistoricoChequeTroco','Historico de cheque troco')")
        codigoSQL.AppendLine("")

        ' The outer check looks at the whole Relatorio table, so once any company has report 308,
        ' nothing is inserted. When it does run, the LEFT JOIN with Relatorio.Cd_Relatorio IS NULL
        ' keeps only the companies without that report. For example, with two companies and no 308
        ' rows, two rows are inserted.
        codigoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 308)")
        codigoSQL.AppendLine("INSERT INTO Relatorio")
        codigoSQL.AppendLine("           (Cd_PessoaUsuaria")
        codigoSQL.AppendLine("           ,Cd_Relatorio")
        codigoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        codigoSQL.AppendLine("           ,Ds_Agrupamento")
        codigoSQL.AppendLine("           ,Ds_Aplicacao")
        codigoSQL.AppendLine("           ,Ic_Ativo")
        codigoSQL.AppendLine("           ,Ic_Sincronizado")
        codigoSQL.AppendLine("           ,No_Atualizacao")
        codigoSQL.AppendLine("           ,No_BDFezAtualizacao")
        codigoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        codigoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        codigoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        codigoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        codigoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        codigoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        codigoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Values map positionally to the column list: report 308 with filter 48 (added earlier in
        ' this same script), file name, grouping '-', no application text, Ic_Ativo 1, and zeros
        ' for the sync and alert flags. 'IdLancamento' goes into Ds_CamposFiltrosObrigatorio, and
        ' the disable and no-parameter lists are NULL.
        codigoSQL.AppendLine("           308,48,'RelHistoricoChequeTroco01.rpt','-',NULL,1,0,NULL,0,0,0,0,NULL,'IdLancamento',NULL")
        codigoSQL.AppendLine("FROM       EmpresaUsuaria")
        codigoSQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        codigoSQL.AppendLine("                    And Cd_Relatorio = 308")
        codigoSQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        codigoSQL.AppendLine("")

        ' The check and the join both match on the report code and the location text 'Cheque
        ' troco'. The same report can therefore be listed under a different location without
        ' blocking this insert.
        codigoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 308 And Ds_LocalRelatorio ='Cheque troco')")
        codigoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        codigoSQL.AppendLine("           (Cd_PessoaUsuaria")
        codigoSQL.AppendLine("           ,Cd_Relatorio")
        codigoSQL.AppendLine("           ,Ds_LocalRelatorio")
        codigoSQL.AppendLine("           ,Ds_Relatorio")
        codigoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        codigoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        codigoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Both Ic_UtilizadoSistema01 and Ic_UtilizadoSistema05 are set to 1 for the new location.
        codigoSQL.AppendLine("           308,'Cheque troco','Histórico cheque troco ',1,1")
        codigoSQL.AppendLine("FROM       EmpresaUsuaria")
        codigoSQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        codigoSQL.AppendLine("                    And Cd_Relatorio = 308")
        codigoSQL.AppendLine("                    And Ds_LocalRelatorio = 'Cheque troco'")
        codigoSQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        codigoSQL.AppendLine("")

        Return codigoSQL.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        ' Adds a nullable integer column to TransacaoTEF, so existing transactions keep NULL
        ' there.
        codigoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'TransacaoTEF' And COLUMN_NAME = 'Cd_BandeiraSitef')")
        codigoSQL.AppendLine("ALTER TABLE TransacaoTEF")
        codigoSQL.AppendLine("ADD Cd_BandeiraSitef int NULL")
        codigoSQL.AppendLine("")

        ' The INSERT has no column list, so the values must match the table's columns exactly in
        ' count and order. If a column is added to TipoNF, this statement stops matching. It is
        ' guarded only by Cd_TipoNF 105, so an existing row with that code is left as it is.
        codigoSQL.AppendLine("IF NOT EXISTS(Select * From TipoNF Where Cd_TipoNF = 105)")
        codigoSQL.AppendLine("INSERT INTO TipoNF VALUES(105,1,1,'NFC-e(EMISSAO PROPRIA) JET OIL',3,2,1,1,NULL,1,1,65,1,1,1,1,1,1,1,1,1,1,1,1,1,0,1,0,0,0,1,0)")

        codigoSQL.AppendLine("")

        Return codigoSQL.ToString
    End Function

    ''' <summary>
    ''' Same two-step pattern as report 308: first the Relatorio row for each company, then its
    ''' LocalRelatorioMostrado entry. This time the report uses filter 1 instead of a filter added
    ''' in this script.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4SQL() As String

        Dim codigoSQL As New System.Text.StringBuilder

        codigoSQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 309)")
        codigoSQL.AppendLine("INSERT INTO Relatorio")
        codigoSQL.AppendLine("           (Cd_PessoaUsuaria")
        codigoSQL.AppendLine("           ,Cd_Relatorio")
        codigoSQL.AppendLine("           ,Cd_FiltroRelatorio")
        codigoSQL.AppendLine("           ,Nm_ArquivoRelatorio")
        codigoSQL.AppendLine("           ,Ds_Agrupamento")
        codigoSQL.AppendLine("           ,Ds_Aplicacao")
        codigoSQL.AppendLine("           ,Ic_Ativo")
        codigoSQL.AppendLine("           ,Ic_Sincronizado")
        codigoSQL.AppendLine("           ,No_Atualizacao")
        codigoSQL.AppendLine("           ,No_BDFezAtualizacao")
        codigoSQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        codigoSQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        codigoSQL.AppendLine("           ,Ic_ExigirSincronizacao")
        codigoSQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        codigoSQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        codigoSQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        codigoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Positional mapping: report 309, filter 1, file name, grouping '-', and a description in
        ' Ds_Aplicacao. 'DtInicial,DtFinal' is written both to Ds_CamposFiltrosDesabilitar and to
        ' Ds_CamposFiltrosObrigatorio, and Ds_CampoFiltroNaoAtribuirParametro is NULL.
        codigoSQL.AppendLine("           309,1,'RelAcumuloEResgateBeblue.rpt','-','Analisar acumulos e resgates de cashback Beblue',1,0,NULL,0,0,0,0,'DtInicial,DtFinal','DtInicial,DtFinal',NULL")
        codigoSQL.AppendLine("FROM       EmpresaUsuaria")
        codigoSQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        codigoSQL.AppendLine("                    And Cd_Relatorio = 309")
        codigoSQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        codigoSQL.AppendLine("")

        ' As with report 308, the outer guard skips every company as soon as one row for report
        ' 309 at this location exists. Otherwise the LEFT JOIN adds the row only for companies
        ' that lack it.
        codigoSQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 309 And Ds_LocalRelatorio ='Transacao Beblue')")
        codigoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        codigoSQL.AppendLine("           (Cd_PessoaUsuaria")
        codigoSQL.AppendLine("           ,Cd_Relatorio")
        codigoSQL.AppendLine("           ,Ds_LocalRelatorio")
        codigoSQL.AppendLine("           ,Ds_Relatorio")
        codigoSQL.AppendLine("           ,Ic_UtilizadoSistema01")
        codigoSQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        codigoSQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        codigoSQL.AppendLine("           309,'Transacao Beblue','Acúmulos e Resgates Beblue Analítico',1,1")
        codigoSQL.AppendLine("FROM       EmpresaUsuaria")
        codigoSQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        codigoSQL.AppendLine("                    And Cd_Relatorio = 309")
        codigoSQL.AppendLine("                    And Ds_LocalRelatorio = 'Transacao Beblue'")
        codigoSQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        codigoSQL.AppendLine("")

        ' Returned as one script; nothing in this method runs it or checks the outcome of any
        ' statement.
        Return codigoSQL.ToString
    End Function

#End Region

#End Region

End Class
