' Builds the T-SQL text for a series of database upgrade steps, with one shared function per step
' that returns its script to the caller. Each function creates its own StringBuilder, appends one
' line per SQL line with blank lines between statements, and returns the text without touching the
' database itself. Most inserts are guarded with IF NOT EXISTS or a LEFT JOIN … IS NULL anti-join,
' so rerunning them adds nothing twice. The vehicle steps work through a temp table that is
' created, used and dropped within one script. Some steps depend on earlier ones: the vehicle
' cleanup assumes the plate conversion already ran, and dropping the product price column assumes
' its values were copied first.
Imports System.Text

Partial Class ParametroDALSQL

    '<incluir_alteracao_estrutura_banco 1.6.5.1/>

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4SQL() As String
        ' The classification rows are inserted top-down (chapter, heading, subheading, item,
        ' subitem), each followed by its CEST link, so a parent key exists before any child row
        ' refers to it.
        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("-- Criar 39233090 Finalizar 39233000 ")

        ' Each insert sits under its own IF NOT EXISTS on the row's key, so rerunning the script
        ' leaves existing rows alone and adds only what is missing; Ic_Sincronizado starts at 0 on
        ' every new row.
        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMCapitulo WHERE Cd_NCMCapitulo = 39)")
        sql.AppendLine("INSERT INTO NCMCapitulo (Cd_NCMCapitulo,Ic_Sincronizado) VALUES(39, 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMCapituloCEST WHERE Cd_NCMCapitulo = 39 And Cd_CEST = '2806100')")
        sql.AppendLine("INSERT INTO NCMCapituloCEST (Cd_NCMCapitulo, Cd_CEST, Ic_Sincronizado) VALUES (39, '2806100', 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMPosicao WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23)")
        sql.AppendLine("INSERT INTO NCMPosicao (Cd_NCMCapitulo, Cd_NCMPosicao, Ic_Sincronizado) VALUES(39, 23, 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMPosicaoCEST WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_CEST = '2806100')")
        sql.AppendLine("INSERT INTO NCMPosicaoCEST (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_CEST, Ic_Sincronizado) VALUES(39, 23, '2806100', 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMSubPosicao WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30)")
        sql.AppendLine("INSERT INTO NCMSubPosicao (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Ic_Sincronizado)  VALUES(39, 23, 30, 0)")
        sql.AppendLine("")

        ' Unlike the other CEST checks, this one does not filter on Cd_CEST, so any CEST already
        ' linked to subheading 39.23.30 stops the '2806100' link from being added here.
        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMSubPosicaoCEST WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30)")
        sql.AppendLine("INSERT INTO NCMSubPosicaoCEST (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Cd_CEST, Ic_Sincronizado) VALUES(39, 23, 30, '2806100', 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMItem WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30 And Cd_NCMItem = 9)")
        sql.AppendLine("INSERT INTO NCMItem (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Cd_NCMItem, Ic_Sincronizado) VALUES(39, 23, 30, 9, 0)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMItemCEST WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30 And Cd_NCMItem = 9)")
        sql.AppendLine("INSERT INTO NCMItemCEST (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Cd_NCMItem, Cd_CEST, Ic_Sincronizado) VALUES(39, 23, 30, 9, '2806100', 0)")
        sql.AppendLine("")

        ' Only the existence of the five-part key is checked; an existing subitem keeps whatever
        ' Ds_NCM, name and dates it already has, because nothing below updates them.
        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMSubItem WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30 And Cd_NCMItem = 9 And Cd_NCMSubItem = 0)")
        ' Ds_NCM joins the key parts in order: 39 | 23 | 30 | 9 | 0 gives '39233090'. Dt_Inicio
        ' is a string literal, which SQL Server reads using the session's date format. The Dt_Fim
        ' set below uses the unseparated 'yyyymmdd' form, which converts under any date format.
        sql.AppendLine("INSERT INTO NCMSubItem (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Cd_NCMItem, Cd_NCMSubItem, Ds_NCM, Nm_NCMSubItem, Ic_Sincronizado, Dt_Inicio, Dt_Fim) VALUES(39, 23, 30, 9, 0, '39233090', 'GARRAFOES, GARRAFAS, FRASCOS E ARTIGOS SEMELHANTES', 0, '01/01/2016', NULL)")
        sql.AppendLine("")

        sql.AppendLine("IF NOT Exists (SELECT * FROM NCMSubItemCEST WHERE Cd_NCMCapitulo = 39 And Cd_NCMPosicao = 23 And Cd_NCMSubPosicao = 30 And Cd_NCMItem = 9 And Cd_NCMSubItem = 0 And Cd_CEST = '2806100')")
        sql.AppendLine("INSERT INTO NCMSubItemCEST (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Cd_NCMItem, Cd_NCMSubItem, Cd_CEST, Ic_Sincronizado) VALUES(39, 23, 30, 9, 0, '2806100', 0)")
        sql.AppendLine("")

        'Preencher: Dt_Fim
        sql.AppendLine("UPDATE NCMSubItem")
        sql.AppendLine("SET Dt_Fim = '20210113'")
        ' This closes the sibling subitem whose key 39 | 23 | 30 | 0 | 0 reads as '39233000', the
        ' code being replaced; setting Dt_Fim keeps that row in place instead of deleting it.
        sql.AppendLine("WHERE Cd_NCMCapitulo = 39")
        sql.AppendLine("      And Cd_NCMPosicao = 23")
        sql.AppendLine("	  And Cd_NCMSubPosicao = 30")
        sql.AppendLine("	  And Cd_NCMItem = 0")
        sql.AppendLine("	  And Cd_NCMSubItem = 0")
        sql.AppendLine("")

        ' Products still classified under '39233000' are moved to '39233090' and given CEST
        ' '2806100' in one statement; on a rerun no product matches the old code any more, so
        ' nothing changes.
        sql.AppendLine("UPDATE  Produto")
        sql.AppendLine("SET Ds_ClassificacaoFiscal = '39233090'")
        sql.AppendLine("   ,Cd_CEST = '2806100'")
        sql.AppendLine("WHERE Ds_ClassificacaoFiscal = '39233000'")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    '<incluir_alteracao_estrutura_banco 1.6.5.2/>

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' This guard checks report 313 for any company, so once a single company has it, the whole
        ' insert is skipped for the rest; the anti-join below then adds one row per EmpresaUsuaria
        ' that lacks report 313.
        sql.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 313)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Atualizacao")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        ' The literal values follow the column list above position by position; adding or
        ' reordering a column means changing both lists together.
        sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("           313,1,'RelAcumuloBeblue05.rpt','-','Analisar acumulos de cashback Beblue dia a dia',1,0,NULL,0,0,0,0,'DtInicial,DtFinal','DtInicial,DtFinal',NULL")
        sql.AppendLine("FROM       EmpresaUsuaria")
        sql.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Cd_Relatorio = 313")
        sql.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        sql.AppendLine("")

        ' Same pattern as the report insert, keyed on report 313 plus the display location name:
        ' one row per company that does not already show the report there.
        sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 313 And Ds_LocalRelatorio ='Transacao Beblue')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("           313,'Transacao Beblue','Acumulo Beblue sintético, totalizado por dia',1,1")
        sql.AppendLine("FROM       EmpresaUsuaria")
        sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Cd_Relatorio = 313")
        sql.AppendLine("                    And Ds_LocalRelatorio = 'Transacao Beblue'")
        sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    '<incluir_alteracao_estrutura_banco 1.6.5.3/>

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Only rows still at No_TipoPessoa 0 are classified, by the length of Cd_CgcCpf: more than
        ' 14 characters gives 2 and fewer than 15 gives 1. For example, an 18-character value
        ' becomes 2 and an 11-character one becomes 1. The two ranges don't overlap, so statement
        ' order doesn't matter. A NULL Cd_CgcCpf makes LEN return NULL, so both conditions are
        ' unknown and the row stays at 0.
        sql.AppendLine("UPDATE Pessoa")
        sql.AppendLine("SET No_TipoPessoa = 2")
        sql.AppendLine("WHERE No_TipoPessoa = 0")
        sql.AppendLine("And LEN(Cd_CgcCpf) > 14")
        sql.AppendLine("")

        sql.AppendLine("UPDATE Pessoa")
        sql.AppendLine("SET No_TipoPessoa = 1")
        sql.AppendLine("WHERE No_TipoPessoa = 0")
        sql.AppendLine("And LEN(Cd_CgcCpf) < 15")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    '<incluir_alteracao_estrutura_banco 1.6.5.4/>

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Adds card EDI administrator 6 once; a second run finds the key and inserts nothing.
        sql.AppendLine("IF NOT EXISTS (SELECT * FROM AdministradoraCartaoEDI WHERE Cd_AdministradoraCartaoEDI = 6)")
        sql.AppendLine("INSERT INTO AdministradoraCartaoEDI (Cd_AdministradoraCartaoEDI,Nm_AdministradoraCartaoEDI,Ic_Sincronizado) VALUES(6,'SAFRAPAY',0)")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Converts seven-character plates that have no separator into a hyphenated form, taking the
    ''' first three characters, then '-', then the next four, so 'ABC1234' becomes 'ABC-1234'. The
    ''' old rows are copied to #Excluir1, new rows are inserted under the new code, and every
    ''' referencing table is repointed. Only then are the old Veiculo rows deleted; deleting before
    ''' repointing would leave references to codes no longer present in Veiculo.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Dropping any leftover #Excluir1 first lets SELECT INTO create it even when an earlier
        ' run in the same session stopped before its own cleanup.
        sql.AppendLine("if object_id('tempdb..#Excluir1') is not null")
        sql.AppendLine("   drop table #Excluir1")
        sql.AppendLine("")

        sql.AppendLine("SELECT *")
        sql.AppendLine("INTO   #Excluir1")
        sql.AppendLine("FROM   Veiculo")
        ' A code qualifies when its trimmed length is 7 and it contains none of '-', '.', ',' or
        ' ']', so a plate that already holds a hyphen is skipped.
        sql.AppendLine("WHERE  Len(LTrim(Rtrim(Cd_Veiculo))) = 7")
        sql.AppendLine("       And CHARINDEX('-',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX('.',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX(',',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX(']',Cd_Veiculo) = 0")
        sql.AppendLine("")

        ' The INSERT has no column list, so the SELECT must name #Excluir1's columns in Veiculo's
        ' column order; a new Veiculo column has to be added here too.
        sql.AppendLine("INSERT INTO Veiculo")
        sql.AppendLine("SELECT #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("      ,Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4) As Cd_Veiculo")
        sql.AppendLine("      ,#Excluir1.Nm_Marca")
        sql.AppendLine("      ,#Excluir1.Nm_IdCliente")
        sql.AppendLine("      ,#Excluir1.Nm_Cor")
        sql.AppendLine("      ,#Excluir1.Cd_Cliente")
        sql.AppendLine("      ,#Excluir1.Nm_InfFreAba")
        sql.AppendLine("      ,#Excluir1.No_SituacaoCredito")
        sql.AppendLine("      ,#Excluir1.Ds_SituacaoCredito")
        sql.AppendLine("      ,#Excluir1.Tx_DesPag")
        sql.AppendLine("      ,#Excluir1.Vl_Limite")
        sql.AppendLine("      ,#Excluir1.Fl_AbastecerSomento1VezDia")
        sql.AppendLine("      ,#Excluir1.Ic_Sincronizado")
        sql.AppendLine("      ,#Excluir1.No_Atualizacao")
        sql.AppendLine("      ,#Excluir1.No_BDFezAtualizacao")
        sql.AppendLine("      ,#Excluir1.Cd_CentroDeCustoCliente")
        sql.AppendLine("FROM   #Excluir1")
        ' The anti-join skips plates whose hyphenated form already exists for the same company, so
        ' no duplicate key is inserted. Such old rows are still repointed and deleted below, which
        ' merges them into the existing vehicle.
        sql.AppendLine("       LEFT JOIN Veiculo ON Veiculo.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("	             And Veiculo.Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("WHERE  Veiculo.Cd_Veiculo IS NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE NotaSaida")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        ' A LEFT JOIN with WHERE NotaSaida.Cd_Veiculo IS NOT NULL keeps only matched rows, so it
        ' works as an inner join: only notes carrying an old plate of the same company change. The
        ' same holds for Bico and CartaoRfId below.
        sql.AppendLine("       LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("	             And NotaSaida.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("WHERE  NotaSaida.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE CupomFiscal")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        sql.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("	              And CupomFiscal.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("WHERE  CupomFiscal.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE Bico")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        sql.AppendLine("       LEFT JOIN Bico ON Bico.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("	             And Bico.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("WHERE  Bico.Cd_Veiculo IS NOT NULL ")
        sql.AppendLine("")

        sql.AppendLine("UPDATE CartaoRfId")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        sql.AppendLine("       LEFT JOIN CartaoRfId ON CartaoRfId.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("	             And CartaoRfId.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("WHERE  CartaoRfId.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        ' No WHERE is needed here, because the INNER JOIN alone limits the update to rows holding
        ' the old plate for that company.
        sql.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("                              AND Abastecimento.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("")

        sql.AppendLine("UPDATE LogLiberacaoBico")
        sql.AppendLine("SET    Cd_Veiculo = Substring(#Excluir1.Cd_Veiculo,1,3) + '-' + Substring(#Excluir1.Cd_Veiculo,4,4)")
        sql.AppendLine("FROM   #Excluir1")
        sql.AppendLine("       INNER JOIN LogLiberacaoBico ON LogLiberacaoBico.Cd_PessoaUsuaria = #Excluir1.Cd_PessoaUsuaria")
        sql.AppendLine("                                 AND LogLiberacaoBico.Cd_Veiculo = #Excluir1.Cd_Veiculo")
        sql.AppendLine("")

        ' This runs last, after every referencing table above points at the new code, so the old
        ' rows can go without leaving references behind.
        sql.AppendLine("DELETE Veiculo")
        sql.AppendLine("FROM   Veiculo")
        sql.AppendLine("       INNER JOIN #Excluir1 ON #Excluir1.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sql.AppendLine("	              And #Excluir1.Cd_Veiculo = Veiculo.Cd_Veiculo")
        sql.AppendLine("")

        ' The closing drop removes the temp table so it does not linger in the session for later
        ' scripts.
        sql.AppendLine("if object_id('tempdb..#Excluir1') is not null")
        sql.AppendLine("   drop table #Excluir1")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Removes every vehicle whose code is not in the hyphenated form checked below, after first
    ''' setting Cd_Veiculo to NULL wherever those codes are referenced. It relies on the previous
    ''' step having run: a seven-character plate left unconverted fails the eight-character test and
    ''' would be deleted here instead of converted.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("If object_id('tempdb..#Excluir2') is not null")
        sql.AppendLine("   drop table #Excluir2")
        sql.AppendLine("")

        sql.AppendLine("SELECT *")
        sql.AppendLine("INTO   #Excluir2")
        sql.AppendLine("FROM   Veiculo")
        ' A code is kept only if its trimmed length is 8, its first '-' is at position 4 and none
        ' of the other listed characters appear. 'ABC-1234' stays, while 'ABC1234', 'AB-12345' or
        ' an empty code are collected for removal. For a NULL code the whole test is unknown, and
        ' NOT of unknown is still unknown, so NULL codes are not selected.
        sql.AppendLine("WHERE  Not (Len(LTrim(Rtrim(Cd_Veiculo))) = 8")
        sql.AppendLine("       And CHARINDEX('-',Cd_Veiculo) = 4")
        sql.AppendLine("	   And CHARINDEX('.',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX(',',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX('´',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX('^',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX('~',Cd_Veiculo) = 0")
        sql.AppendLine("	   And CHARINDEX(']',Cd_Veiculo) = 0)")
        sql.AppendLine("")

        ' References are cleared before the delete so no row is left pointing at a removed
        ' vehicle. Matching is per company and exact code, and the LEFT JOIN plus IS NOT NULL
        ' again acts as an inner join.
        sql.AppendLine("UPDATE NotaSaida")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("	             And NotaSaida.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  NotaSaida.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE CupomFiscal")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("	              And CupomFiscal.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  CupomFiscal.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE Bico")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       LEFT JOIN Bico ON Bico.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("	             And Bico.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  Bico.Cd_Veiculo IS NOT NULL ")
        sql.AppendLine("")

        sql.AppendLine("UPDATE CartaoRfId")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       LEFT JOIN CartaoRfId ON CartaoRfId.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("	             And CartaoRfId.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  CartaoRfId.Cd_Veiculo IS NOT NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("                              AND Abastecimento.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  Abastecimento.Cd_Veiculo Is Not NULL")
        sql.AppendLine("")

        sql.AppendLine("UPDATE LogLiberacaoBico")
        sql.AppendLine("SET    Cd_Veiculo = NULL")
        sql.AppendLine("FROM   #Excluir2")
        sql.AppendLine("       LEFT JOIN LogLiberacaoBico ON LogLiberacaoBico.Cd_PessoaUsuaria = #Excluir2.Cd_PessoaUsuaria")
        sql.AppendLine("                                 AND LogLiberacaoBico.Cd_Veiculo = #Excluir2.Cd_Veiculo")
        sql.AppendLine("WHERE  LogLiberacaoBico.Cd_Veiculo Is Not NULL")
        sql.AppendLine("")

        ' The delete runs only after all six referencing tables have dropped these codes.
        sql.AppendLine("DELETE Veiculo")
        sql.AppendLine("FROM   Veiculo")
        sql.AppendLine("       INNER JOIN #Excluir2 ON #Excluir2.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sql.AppendLine("	              And #Excluir2.Cd_Veiculo = Veiculo.Cd_Veiculo")
        sql.AppendLine("")

        sql.AppendLine("if object_id('tempdb..#Excluir2') is not null")
        sql.AppendLine("   drop table #Excluir2")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    '<incluir_alteracao_estrutura_banco 1.6.5.5/>

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Cd_UsuarioUltimaEdicao is made nullable first because the insert below supplies no value
        ' for it.
        sql.AppendLine("ALTER TABLE PrecoProduto")
        sql.AppendLine("ALTER COLUMN Cd_UsuarioUltimaEdicao int NULL")
        sql.AppendLine("")

        ' Writes one price row per product with a non-NULL Vl_Preco, stamped by GetDate() with the
        ' server's current time. There is no existence check, so each run adds another row per
        ' product.
        sql.AppendLine("INSERT INTO PrecoProduto (Cd_PessoaUsuaria,Cd_Produto,Vl_Preco,Dt_UltimaEdicao)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        sql.AppendLine("       Cd_Produto,")
        sql.AppendLine("	   Vl_Preco,")
        sql.AppendLine("	   GetDate()")
        sql.AppendLine("FROM   Produto")
        sql.AppendLine("WHERE  Vl_Preco IS NOT NULL")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Drops Produto.Vl_Preco only while INFORMATION_SCHEMA still lists it, so a rerun after the
    ''' column is gone does nothing. It has to follow Parte1, which reads that column to fill
    ''' PrecoProduto.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Produto' And COLUMN_NAME = 'Vl_Preco')")
        sql.AppendLine("Alter Table Produto")
        sql.AppendLine("Drop Column Vl_Preco")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3SQL() As String

        Dim sql As StringBuilder = New StringBuilder

        ' Copies the fueling price into the note item's Vl_UnitTabela, matching on company and
        ' fueling code, and only where the two prices differ.
        sql.AppendLine("UPDATE ItemNotaSaida")
        sql.AppendLine("SET    Vl_UnitTabela = Abastecimento.Vl_Preco")
        sql.AppendLine("FROM   ItemNotaSaida")
        sql.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                               AND Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        ' A NULL on either side makes <> unknown, so those rows keep their current value.
        sql.AppendLine("WHERE  ItemNotaSaida.Vl_UnitTabela <> Abastecimento.Vl_Preco")
        ' Convert(Date, ...) drops the time of day from Dt_Termino before the comparison, and the
        ' string literal is turned into a date under the session's date format.
        sql.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) > '01/01/2019'")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

End Class
