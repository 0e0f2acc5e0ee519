' Builds T-SQL upgrade scripts, one function per target database version, each returning a single
' multi-statement string for a caller to execute. Most statements are guarded by an existence
' test, so running a script again on an upgraded database skips column additions and seed rows
' that are already present. Some statements have no guard: the updates, the table drop and the
' rebuild. Those run on every execution. In T-SQL an unbracketed IF governs only the one statement
' after it, so each guard protects exactly one ALTER or INSERT.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Adds the nullable Pessoa.Nm_EMail column of up to 200 characters, checking
    ''' INFORMATION_SCHEMA first so an existing column is left untouched.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1378Sql() As String
        Dim sql As New StringBuilder
        ' AppendLine ends every fragment with a line break, so adjacent statements stay separated
        ' without semicolons or GO. The whole returned string therefore runs as one batch.
        sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("              Where TABLE_NAME = 'Pessoa'")
        sql.AppendLine("                    And COLUMN_NAME = 'Nm_EMail')")
        sql.AppendLine("Alter Table Pessoa")
        sql.AppendLine("Add Nm_EMail Varchar(200) NULL")
        Return sql.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1379Sql() As String
        Dim sql As New StringBuilder
        sql.AppendLine("If Not Exists(SELECT *")
        ' Uses sys.all_columns joined to sys.all_objects rather than INFORMATION_SCHEMA. Both
        ' tests match on table and column name only.
        sql.AppendLine("              FROM   Sys.all_columns As Col")
        sql.AppendLine("                     INNER JOIN Sys.all_objects As Tab ON Tab.object_id = Col.object_id")
        sql.AppendLine("              WHERE  Tab.name = 'Promocao'")
        sql.AppendLine("                     And Col.name = 'Tx_CashBack')")
        sql.AppendLine("ALTER TABLE Promocao")
        ' decimal(5,2) stores values up to 999.99, with two digits after the point.
        sql.AppendLine("ADD Tx_CashBack decimal(5,2)")

        ' This guard covers only the ALTER directly below it. The cashback column above has
        ' already been handled by its own IF.
        sql.AppendLine("If Not Exists(Select * ")
        sql.AppendLine("               From  INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("			   Where  Table_Name = 'Computador'")
        sql.AppendLine("			          And Column_Name = 'Qt_MinutoNfeOffLine')")
        sql.AppendLine("Alter Table Computador")
        ' Because the column is NOT NULL with a default, existing Computador rows receive 10 when
        ' the column is added, so the ALTER succeeds on a populated table.
        sql.AppendLine("Add   Qt_MinutoNfeOffLine Int NOT NULL Default 10")

        sql.AppendLine("If Not Exists(Select * ")
        sql.AppendLine("               From  INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("			   Where  Table_Name = 'Computador'")
        sql.AppendLine("			          And Column_Name = 'Qt_MinutoNfeOffLine')")
        sql.AppendLine("Alter Table Computador")
        sql.AppendLine("Add   Qt_MinutoNfeOffLine Int NOT NULL Default 10")

        Return sql.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1381Sql() As String
        Dim sql As New StringBuilder
        ' Adds two optional date columns, Dt_Inicio and Dt_Fim, to NCMSubItem, each with its own
        ' guard so one can be added when the other already exists.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From  INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("              Where TABLE_NAME = 'NCMSubItem'")
        sql.AppendLine("                    And COLUMN_NAME ='Dt_Inicio')")
        sql.AppendLine("Alter Table NCMSubItem")
        sql.AppendLine("Add  Dt_Inicio Date NULL")
        ' The blank line is cosmetic. Statement separation comes from the line breaks that
        ' AppendLine adds.
        sql.AppendLine("")
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("             From   INFORMATION_SCHEMA.COLUMNS")
        sql.AppendLine("             Where  TABLE_NAME = 'NCMSubItem'")
        sql.AppendLine("                    And COLUMN_NAME ='Dt_Fim')")
        sql.AppendLine("Alter Table NCMSubItem")
        sql.AppendLine("Add  Dt_Fim Date NULL")
        Return sql.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1383Sql() As String
        Dim sql As New StringBuilder
        ' The guard keys on the code 8 alone. If any row already has that code, this INSERT is
        ' skipped even when its description differs.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From ModoAutorizacaoRecebimento")
        sql.AppendLine("              Where Cd_ModoAutorizacaoRecebimento = 8)")
        sql.AppendLine("INSERT INTO ModoAutorizacaoRecebimento")
        sql.AppendLine("           (Cd_ModoAutorizacaoRecebimento")
        sql.AppendLine("           ,Ds_ModoAutorizacaoRecebimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (8,")
        sql.AppendLine("            'CASHBACKBEBLUE')")
        sql.AppendLine("")
        ' This UPDATE has no guard and runs every time. It points receipt type 198 at mode 8,
        ' which the insert above ensures exists, so the foreign value is present before it is
        ' assigned.
        sql.AppendLine("UpDate TipoRecebimento")
        sql.AppendLine("Set    Cd_ModoAutorizacaoRecebimento = 8")
        sql.AppendLine("Where  Cd_TipoRecebimento = 198")
        sql.AppendLine("")
        ' Seeds a SequenciadorGeral counter named Cd_ResgateFidelidadeAdministradora starting at
        ' 1, only when no counter with that name exists.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("       From SequenciadorGeral")
        sql.AppendLine("       Where Nm_Atributo = 'Cd_ResgateFidelidadeAdministradora')")
        sql.AppendLine("Insert Into SequenciadorGeral")
        sql.AppendLine("       (Nm_Atributo,")
        sql.AppendLine("	    No_Sequencial)")
        sql.AppendLine("Values")
        sql.AppendLine("      ('Cd_ResgateFidelidadeAdministradora',")
        sql.AppendLine("	   1)")
        sql.AppendLine("")
        ' The table is dropped and rebuilt rather than altered, so any rows it held are discarded
        ' each time this script runs.
        sql.AppendLine("Drop Table AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("")
        sql.AppendLine("CREATE TABLE AcumuloFidelidadeAdministradoraNotaSaida( ")
        sql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sql.AppendLine("	No_Nota              int  NOT NULL ,")
        sql.AppendLine("	Cd_TipoNF            tinyint  NOT NULL ,")
        ' All four columns are NOT NULL, which the primary key added next requires.
        sql.AppendLine("	Cd_AcumuloFidelidadeAdministradora integer  NOT NULL)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        ' The key spans all four columns. One sale note can therefore link to several accumulation
        ' records, but each note and record pair appears only once.
        sql.AppendLine("	ADD  PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,No_Nota ASC,Cd_TipoNF ASC,Cd_AcumuloFidelidadeAdministradora ASC)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        ' Column order here must match the order of the referenced NotaSaida key. A link row can
        ' be inserted only when the matching NotaSaida row exists.
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        sql.AppendLine("")
        ' These constraints are unnamed, so SQL Server generates their names. Later scripts must
        ' look them up to drop them.
        sql.AppendLine("ALTER TABLE AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_AcumuloFidelidadeAdministradora) REFERENCES AcumuloFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_AcumuloFidelidadeAdministradora)")
        Return sql.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1Sql() As String
        Dim sql As New StringBuilder
        ' This unguarded UPDATE renames product 2147483647, the largest Int32 value, for every
        ' Cd_PessoaUsuaria that has it.
        sql.AppendLine("UpDate Produto")
        sql.AppendLine("Set    Nm_Produto = 'RESTITUIÇÃO DE ICMS ST - ASPECTO QUANTITATIVO'")
        sql.AppendLine("Where  Cd_Produto = 2147483647")
        sql.AppendLine("")
        ' The guard checks Cd_Produto alone. If any user already has product 2147483646, nothing
        ' below is inserted for anyone.
        sql.AppendLine("If Not Exists(Select * ")
        sql.AppendLine("              From   Produto ")
        sql.AppendLine("			  Where  Cd_Produto = 2147483646)")
        sql.AppendLine("Insert Into Produto(Cd_PessoaUsuaria,Cd_Produto,Nm_Produto,No_Tipo,Cd_Unidade,Cd_GrupoProduto,Cd_Natureza,No_SitTributaria,Vl_Preco,Qt_Venda,Qt_Estoque,Fl_VendBomba")
        sql.AppendLine("                   ,Vl_CustoMedio,Vl_CredIcmsMedio,No_TribIcms,No_PresIcms,Tx_Icms,Tx_IcmsSub,Tx_BaseCalculo,Vl_PresIcms,Cd_Origem,Qt_Emitir,Fl_Complemento,Cd_ProdutoSEF")
        sql.AppendLine("                   ,Cd_ContaMargemContribuicao,Vl_CredIcmsMedioInicial,Ic_PermitidoVenderFracaoDeUnidade,Tx_IcmsStAnterior,Vl_BaseCalculoIcmsStAnterior,Ic_Ativo,Qt_DiferencaInventarioEstoque")
        sql.AppendLine("                   ,Cd_GrupoNBM,Ds_CalculoValorTotal,No_CalculoValorTotal,No_TipoProducao,Qt_SugestaoDeCompra,Ds_ClassificacaoFiscal,Cd_GrupoTributacaoPIS,Ds_SiglaProduto,Cd_ProdutoANP")
        sql.AppendLine("                   ,No_ChecksumPAF,Ic_Sincronizado,No_Atualizacao,No_BDFezAtualizacao,Qt_EstoqueMinimo,Cd_CEST,Vl_UltimoCusto,Qt_EstoqueInicial,Vl_CustoMedioInicial,Ic_SemGTIN,Im_Produto)")
        ' Clones the 2147483647 row owned by Cd_PessoaUsuaria 1, changing only the code to
        ' 2147483646 and the name. If that source row is absent, the SELECT returns nothing and no
        ' product is created.
        sql.AppendLine("SELECT Cd_PessoaUsuaria")
        sql.AppendLine("      ,2147483646")
        sql.AppendLine("      ,'COMPLEMENTO DE ICMS ST - ASPECTO QUANTITATIVO'")
        sql.AppendLine("      ,No_Tipo")
        sql.AppendLine("      ,Cd_Unidade")
        sql.AppendLine("      ,Cd_GrupoProduto")
        sql.AppendLine("      ,Cd_Natureza")
        sql.AppendLine("      ,No_SitTributaria")
        sql.AppendLine("      ,Vl_Preco")
        sql.AppendLine("      ,Qt_Venda")
        sql.AppendLine("      ,Qt_Estoque")
        sql.AppendLine("      ,Fl_VendBomba")
        sql.AppendLine("      ,Vl_CustoMedio")
        sql.AppendLine("      ,Vl_CredIcmsMedio")
        sql.AppendLine("      ,No_TribIcms")
        sql.AppendLine("      ,No_PresIcms")
        sql.AppendLine("      ,Tx_Icms")
        sql.AppendLine("      ,Tx_IcmsSub")
        sql.AppendLine("      ,Tx_BaseCalculo")
        sql.AppendLine("      ,Vl_PresIcms")
        sql.AppendLine("      ,Cd_Origem")
        sql.AppendLine("      ,Qt_Emitir")
        sql.AppendLine("      ,Fl_Complemento")
        sql.AppendLine("      ,Cd_ProdutoSEF")
        sql.AppendLine("      ,Cd_ContaMargemContribuicao")
        sql.AppendLine("      ,Vl_CredIcmsMedioInicial")
        sql.AppendLine("      ,Ic_PermitidoVenderFracaoDeUnidade")
        sql.AppendLine("      ,Tx_IcmsStAnterior")
        sql.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("      ,Ic_Ativo")
        sql.AppendLine("      ,Qt_DiferencaInventarioEstoque")
        sql.AppendLine("      ,Cd_GrupoNBM")
        sql.AppendLine("      ,Ds_CalculoValorTotal")
        sql.AppendLine("      ,No_CalculoValorTotal")
        sql.AppendLine("      ,No_TipoProducao")
        sql.AppendLine("      ,Qt_SugestaoDeCompra")
        sql.AppendLine("      ,Ds_ClassificacaoFiscal")
        sql.AppendLine("      ,Cd_GrupoTributacaoPIS")
        sql.AppendLine("      ,Ds_SiglaProduto")
        sql.AppendLine("      ,Cd_ProdutoANP")
        sql.AppendLine("      ,No_ChecksumPAF")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_Atualizacao")
        sql.AppendLine("      ,No_BDFezAtualizacao")
        sql.AppendLine("      ,Qt_EstoqueMinimo")
        sql.AppendLine("      ,Cd_CEST")
        sql.AppendLine("      ,Vl_UltimoCusto")
        sql.AppendLine("      ,Qt_EstoqueInicial")
        sql.AppendLine("      ,Vl_CustoMedioInicial")
        sql.AppendLine("      ,Ic_SemGTIN")
        sql.AppendLine("      ,Im_Produto")
        sql.AppendLine("FROM   Produto")
        ' Only user 1's row is copied. Even if several users hold product 2147483647, the INSERT
        ' yields at most one new row, because the user and product code select a single product.
        sql.AppendLine("Where  CD_PessoaUsuaria = 1")
        sql.AppendLine("       And Cd_Produto = 2147483647")
        ' This IF follows the INSERT directly with no blank line. Separation still comes from the
        ' preceding line break.
        sql.AppendLine("IF NOT EXISTS( SELECT * ")
        sql.AppendLine("               FROM INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("               WHERE  TABLE_NAME = 'IcmsStdoEstoque' ")
        sql.AppendLine("                      AND  COLUMN_NAME = 'Qt_Compras')")
        sql.AppendLine("ALTER TABLE IcmsStdoEstoque")
        ' Numeric(15,3) holds up to twelve integer digits and three decimals. The NOT NULL default
        ' fills existing rows with 0.
        sql.AppendLine("ADD Qt_Compras Numeric(15,3) NOT NULL Default 0")
        sql.AppendLine("")
        ' The existence test ignores Cd_PessoaUsuaria. A report 269 row for any company blocks the
        ' insert for all of them.
        sql.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 269)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria,")
        sql.AppendLine("		   Cd_Relatorio,")
        sql.AppendLine("		   Cd_FiltroRelatorio,")
        sql.AppendLine("		   Ds_LocalRelatorio,")
        sql.AppendLine("		   Nm_ArquivoRelatorio,")
        sql.AppendLine("		   Ds_Relatorio,")
        sql.AppendLine("		   Ds_Agrupamento,")
        sql.AppendLine("		   Ds_Aplicacao,")
        sql.AppendLine("		   Ic_Ativo,")
        sql.AppendLine("		   No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("		   No_LocalChamada,")
        sql.AppendLine("		   Ic_UtilizadoSistema01,")
        sql.AppendLine("		   Ic_UtilizadoSistema02,")
        sql.AppendLine("		   Ic_UtilizadoSistema03,")
        sql.AppendLine("		   Ic_UtilizadoSistema04,")
        sql.AppendLine("		   Ic_UtilizadoSistema05)")
        ' One report row is produced per EmpresaUsuaria row. For example, with three companies,
        ' three rows with Cd_Relatorio 269 are inserted, each carrying its own Cd_PessoaUsuaria.
        sql.AppendLine("SELECT     Cd_PessoaUsuaria,")
        sql.AppendLine("           269 As Cd_Relatorio, ")
        sql.AppendLine("	       1 As Cd_FiltroRelatorio,")
        sql.AppendLine("	       'Apuracao ST' As Ds_LocalRelatorio,")
        sql.AppendLine("	       'IcmsStdoEstoque02valido.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("	       'Apuração de ICMS ST Sintético (exportado registro 88, exportado csv)' As Ds_Relatorio,")
        sql.AppendLine("	       '-' As Ds_Agrupamento,")
        sql.AppendLine("	       NULL As Ds_Aplicacao,")
        sql.AppendLine("	       1 As Ic_Ativo,")
        sql.AppendLine("	       NULL As No_ExecutarAntesChamadaRelatorio,")
        ' Of the system flags, only Ic_UtilizadoSistema01 is set to 1. Flags 02 through 05 are
        ' NULL, as are Ds_Aplicacao and No_ExecutarAntesChamadaRelatorio.
        sql.AppendLine("	       1 As No_LocalChamada,")
        sql.AppendLine("	       1 As Ic_UtilizadoSistema01,")
        sql.AppendLine("	       NULL As Ic_UtilizadoSistema02,")
        sql.AppendLine("	       NULL As Ic_UtilizadoSistema03,")
        sql.AppendLine("	       NULL As Ic_UtilizadoSistema04,")
        sql.AppendLine("	       NULL As Ic_UtilizadoSistema05")
        sql.AppendLine("FROM       EmpresaUsuaria")
        sql.AppendLine("")
        ' Adds an optional seven-character reference column to NotaSaida. It is guarded like the
        ' other column additions, so rerunning the script leaves an existing column alone.
        sql.AppendLine("If Not Exists(Select *")
        sql.AppendLine("              From  INFORMATION_SCHEMA.COLUMNS ")
        sql.AppendLine("	          Where TABLE_NAME = 'NotaSaida'")
        sql.AppendLine("                    And COLUMN_NAME = 'Ds_MesAnoReferencia')")
        sql.AppendLine("Alter Table NotaSaida")
        sql.AppendLine("Add Ds_MesAnoReferencia Varchar(7) NULL")
        Return sql.ToString
    End Function

End Class
