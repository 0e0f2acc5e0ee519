' Builds SQL Server script text for database upgrades and returns it as strings; no method here
' runs anything against a connection, and the caller executes each returned text. Each method
' collects lines in a StringBuilder and returns them, with blank lines between statements. Methods
' come in numbered parts, and later parts read or change objects created by earlier ones.
' 1494Parte2 fills the column added in 1494Parte1, 1495Parte2 sets the flags added in 1495Parte1,
' 1503Parte2 fills the MenuTWC table created in 1503Parte1, and 1505Parte1 rewrites that data, so
' callers must run them in that order, each as its own batch.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Métodos para obter novas estruturas no banco de dados para esta nova versão"

    ''' <summary>
    ''' Sets the required filter fields of reports, one UPDATE per filter code. Each UPDATE matches
    ''' on Cd_FiltroRelatorio alone, so it changes every Relatorio row that uses that filter, for
    ''' every Cd_PessoaUsuaria. The values are comma-separated field names with no spaces. Filter
    ''' codes not named here (for example 7, 8, 9, 11, 20, 32 and 38) keep their current value. Each
    ''' UPDATE writes a fixed value, so running the script again gives the same result.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3SQL() As String
        Dim str As New StringBuilder()

        ' For example, every report row with filter 1 ends up with exactly 'DtInicial,DtFinal',
        ' and any earlier value is overwritten.
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 1")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 2")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'CdContaAReceberInicial'")
        str.AppendLine("where  Cd_FiltroRelatorio = 3")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 4")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial'")
        str.AppendLine("where  Cd_FiltroRelatorio = 5")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 6")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoDiasAtraso'")
        str.AppendLine("where  Cd_FiltroRelatorio = 10")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 12")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoAno'")
        str.AppendLine("where  Cd_FiltroRelatorio = 13")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoAno,NoFolha'")
        str.AppendLine("where  Cd_FiltroRelatorio = 14")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal,NoFolha'")
        str.AppendLine("where  Cd_FiltroRelatorio = 15")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoAno,NoFolha'")
        str.AppendLine("where  Cd_FiltroRelatorio = 16")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 17")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal,NoDias'")
        str.AppendLine("where  Cd_FiltroRelatorio = 18")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        ' Filter 19 is the only one here that requires four non-date fields: book, product,
        ' supplier and tank capacity.
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoLivro,NmProduto,NmFornecedor,QtCapacidadeTanque'")
        str.AppendLine("where  Cd_FiltroRelatorio = 19")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 21")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,NoFolha'")
        str.AppendLine("where  Cd_FiltroRelatorio = 22")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal,NoDias'")
        str.AppendLine("where  Cd_FiltroRelatorio = 23")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 24")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 25")
        str.AppendLine("")
        ' Filter 26 is set per report instead of per filter. Reports 166, 167 and 168 also require
        ' CdProduto, report 197 requires only the two dates, and any other report with filter 26
        ' is left as it was.
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal,CdProduto'")
        str.AppendLine("where  Cd_Relatorio in(166,167,168)")
        str.AppendLine("       And Cd_FiltroRelatorio = 26")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_Relatorio = 197")
        str.AppendLine("       And Cd_FiltroRelatorio = 26")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 27")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 28")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial'")
        str.AppendLine("where  Cd_FiltroRelatorio = 29")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 30")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 31")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 33")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'NoAno'")
        str.AppendLine("where  Cd_FiltroRelatorio = 34")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        ' Filter 35 requires two date ranges plus a purchase value, five fields in all, which is
        ' the longest list set in this method.
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicialPeriodoInicial,DtFinalPeriodoInicial,DtInicialPeriodoFinal,DtFinalPeriodoFinal,VlCompra'")
        str.AppendLine("where  Cd_FiltroRelatorio = 35")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 36")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 37")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 39")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 40")
        str.AppendLine("")
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_CamposFiltrosObrigatorio = 'DtInicial,DtFinal'")
        str.AppendLine("where  Cd_FiltroRelatorio = 41")
        str.AppendLine("")

        ' The whole series of UPDATEs goes back as one string, so it runs as a single batch.
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Adds two nullable columns, and each one is checked in INFORMATION_SCHEMA first, so a second
    ''' run skips columns that already exist. The new int column has no default, so existing rows
    ''' hold NULL until 1494Parte2 fills them.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1SQL() As String
        Dim str As New StringBuilder()

        ' Without BEGIN/END, the IF controls only the next statement, which is the ALTER TABLE
        ' below it. The blank line does not end its scope.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'EmpresaUsuaria' And COLUMN_NAME = 'No_ModoCalcularAcumuloVeiculo')")
        str.AppendLine("ALTER TABLE EmpresaUsuaria")
        str.AppendLine("ADD No_ModoCalcularAcumuloVeiculo int")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ClienteFidelidade' And COLUMN_NAME = 'Im_ClienteFidelidade')")
        str.AppendLine("ALTER TABLE ClienteFidelidade")
        str.AppendLine("ADD Im_ClienteFidelidade Image NULL")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Kept apart from Parte1 because SQL Server resolves column names when it compiles a batch, so
    ''' a batch that both adds No_ModoCalcularAcumuloVeiculo and updates it can fail.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("UPDATE EmpresaUsuaria")
        ' Sets the mode per company from its person record. A company whose Pessoa.Cd_CgcCpf
        ' equals the fixed literal gets 1, and every other company gets 2.
        str.AppendLine("SET    No_ModoCalcularAcumuloVeiculo = (Case When Pessoa.Cd_CgcCpf = '11.222.333/0001-81' Then 1")
        str.AppendLine("                                             Else 2")
        str.AppendLine("									    End)")
        str.AppendLine("FROM   EmpresaUsuaria")
        ' This is an inner join, so an EmpresaUsuaria row with no matching Pessoa is not updated
        ' and keeps NULL.
        str.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Adds 25 one-character flag columns to Usuario in a single ALTER: Ic_ParametroFidelidade plus
    ''' six groups that each have the suffixes _I, _A, _C and _E (6 × 4 + 1 = 25). The values are
    ''' filled in by 1495Parte2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("ALTER TABLE Usuario")
        str.AppendLine("ADD Ic_ParametroFidelidade Varchar(1),")
        str.AppendLine("    Ic_RegraPontuacao_I Varchar(1),")
        str.AppendLine("    Ic_RegraPontuacao_A Varchar(1),")
        str.AppendLine("    Ic_RegraPontuacao_C Varchar(1),")
        str.AppendLine("    Ic_RegraPontuacao_E Varchar(1),")
        str.AppendLine("    Ic_ClienteFidelidade_I Varchar(1),")
        str.AppendLine("    Ic_ClienteFidelidade_A Varchar(1),")
        str.AppendLine("    Ic_ClienteFidelidade_C Varchar(1),")
        str.AppendLine("    Ic_ClienteFidelidade_E Varchar(1),")
        str.AppendLine("    Ic_EtiquetaRFID_I Varchar(1),")
        str.AppendLine("    Ic_EtiquetaRFID_A Varchar(1),")
        str.AppendLine("    Ic_EtiquetaRFID_C Varchar(1),")
        str.AppendLine("    Ic_EtiquetaRFID_E Varchar(1),")
        str.AppendLine("    Ic_PontosFidelidade_I Varchar(1),")
        str.AppendLine("    Ic_PontosFidelidade_A Varchar(1),")
        str.AppendLine("    Ic_PontosFidelidade_C Varchar(1),")
        str.AppendLine("    Ic_PontosFidelidade_E Varchar(1),")
        str.AppendLine("    Ic_ResgateFidelidade_I Varchar(1),")
        str.AppendLine("    Ic_ResgateFidelidade_A Varchar(1),")
        str.AppendLine("    Ic_ResgateFidelidade_C Varchar(1),")
        str.AppendLine("    Ic_ResgateFidelidade_E Varchar(1),")
        str.AppendLine("    Ic_Brinde_I Varchar(1),")
        str.AppendLine("    Ic_Brinde_A Varchar(1),")
        str.AppendLine("    Ic_Brinde_C Varchar(1),")
        ' The last column in the ADD list has no trailing comma, and adding a column after it
        ' means putting a comma here.
        str.AppendLine("    Ic_Brinde_E Varchar(1)")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Runs after 1495Parte1, because it sets the 25 flag columns that method adds. It also
    ''' reformats phone data, adds report 169 with its menu entries, and raises the minimum version
    ''' in Parametro.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("UPDATE Pessoa")
        ' Rebuilds every Pessoa.Cd_Telefone (there is no WHERE) by putting a single space between
        ' four fixed-width pieces: characters 1–4, 5–22, 23–40 and 41–53. For example, a
        ' 53-character value becomes 56 characters. When the value is shorter, SUBSTRING returns
        ' only what remains, and a NULL phone stays NULL under default NULL concatenation.
        str.AppendLine("SET Cd_Telefone = Substring(Cd_Telefone,1,4) + ' ' + Substring(Cd_Telefone,5,18) + ' ' + Substring(Cd_Telefone,23,18) + ' ' + Substring(Cd_Telefone,41,13)")
        str.AppendLine("")
        ' Sets all 25 new flags to '0' on every Usuario row, because there is no WHERE clause.
        str.AppendLine("UPDATE Usuario")
        str.AppendLine("SET Ic_ParametroFidelidade = '0',")
        str.AppendLine("    Ic_RegraPontuacao_I = '0',")
        str.AppendLine("    Ic_RegraPontuacao_A = '0',")
        str.AppendLine("    Ic_RegraPontuacao_C = '0',")
        str.AppendLine("    Ic_RegraPontuacao_E = '0',")
        str.AppendLine("    Ic_ClienteFidelidade_I = '0',")
        str.AppendLine("    Ic_ClienteFidelidade_A = '0',")
        str.AppendLine("    Ic_ClienteFidelidade_C = '0',")
        str.AppendLine("    Ic_ClienteFidelidade_E = '0',")
        str.AppendLine("    Ic_EtiquetaRFID_I = '0',")
        str.AppendLine("    Ic_EtiquetaRFID_A = '0',")
        str.AppendLine("    Ic_EtiquetaRFID_C = '0',")
        str.AppendLine("    Ic_EtiquetaRFID_E = '0',")
        str.AppendLine("    Ic_PontosFidelidade_I = '0',")
        str.AppendLine("    Ic_PontosFidelidade_A = '0',")
        str.AppendLine("    Ic_PontosFidelidade_C = '0',")
        str.AppendLine("    Ic_PontosFidelidade_E = '0',")
        str.AppendLine("    Ic_ResgateFidelidade_I = '0',")
        str.AppendLine("    Ic_ResgateFidelidade_A = '0',")
        str.AppendLine("    Ic_ResgateFidelidade_C = '0',")
        str.AppendLine("    Ic_ResgateFidelidade_E = '0',")
        str.AppendLine("    Ic_Brinde_I = '0',")
        str.AppendLine("    Ic_Brinde_A = '0',")
        str.AppendLine("    Ic_Brinde_C = '0',")
        str.AppendLine("    Ic_Brinde_E = '0'")
        str.AppendLine("")
        ' The check matches only company 1 and report 169, so a second run inserts nothing.
        str.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 169)")
        str.AppendLine("Insert Into Relatorio(Cd_PessoaUsuaria ,Cd_Relatorio,Cd_FiltroRelatorio,Nm_ArquivoRelatorio,Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,Ic_Sincronizado,No_Atualizacao,No_BDFezAtualizacao,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,Ic_ExigirSincronizacao,Ds_CamposFiltrosDesabilitar,Ds_CamposFiltrosObrigatorio)")
        ' Values line up by position with the column list above. Company 1, report 169 and filter
        ' 26 come first, then the file and grouping, then 'CdGrupoProduto' as the disabled filter
        ' field and 'DtInicial,DtFinal' as the required fields. The filter-26 UPDATEs in
        ' 1491Parte3 named other reports, so the required fields are set here.
        str.AppendLine("               Values(1,169,26,'RelItemNotaSaida05.rpt', 'Produto',NULL,1,NULL,NULL,0,0,NULL,NULL,'CdGrupoProduto','DtInicial,DtFinal')")
        str.AppendLine("")
        ' This INSERT has no column list, so its six values must follow LocalRelatorioMostrado's
        ' column order. The check includes Ds_LocalRelatorio, so each of the two locations for
        ' report 169 is checked and added separately.
        str.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 169 And Ds_LocalRelatorio = 'ProdutoInterno')")
        str.AppendLine("Insert Into LocalRelatorioMostrado Values(1,169,'ProdutoInterno','Venda de produtos, por período de emissão (Cupom Fiscal e Nfce)',1,0)")
        str.AppendLine("")
        str.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 169 And Ds_LocalRelatorio = 'Itens vendidos')")
        str.AppendLine("Insert Into LocalRelatorioMostrado Values(1,169,'Itens vendidos','Venda de produtos, por período de emissão (Cupom Fiscal e Nfce)',1,0)")
        str.AppendLine("")
        ' Only the description text of filter 21 changes, and its required fields set in
        ' 1491Parte3 stay as they are.
        str.AppendLine("Update FiltroRelatorio")
        str.AppendLine("set    Ds_FiltroRelatorio = 'Data inicial e final e funcionário'")
        str.AppendLine("where  Cd_FiltroRelatorio = 21")
        str.AppendLine("")
        ' This matches Cd_Relatorio alone, so report 145 is regrouped for every company, and the
        ' next UPDATE renames its menu text for every location.
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_Agrupamento = 'PRODUTO'")
        str.AppendLine("WHERE  Cd_Relatorio = 145")
        str.AppendLine("")
        str.AppendLine("Update LocalRelatorioMostrado")
        str.AppendLine("set    Ds_Relatorio = 'Venda de produtos, por período de movimento dos caixas (Cupom Fiscal e Nfce)'")
        str.AppendLine("where  Cd_Relatorio = 145 ")
        str.AppendLine("")
        ' With no WHERE, every Parametro row gets minimum version 1495.
        str.AppendLine("Update Parametro")
        str.AppendLine("set    No_VersaoMinimaPermitidaRetGerencial =1495")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Drops Relatorio.No_LocalChamada only if INFORMATION_SCHEMA still lists it, so a second run
    ''' does nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("If Exists(Select *")
        str.AppendLine("          From INFORMATION_SCHEMA.COLUMNS")
        str.AppendLine("          Where TABLE_NAME = 'Relatorio'")
        str.AppendLine("                 And COLUMN_NAME = 'No_LocalChamada')")
        str.AppendLine("Alter Table Relatorio")
        str.AppendLine("Drop Column No_LocalChamada")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Adds report 224 and one PDV menu entry for company 1, each checked for existence first. The
    ''' Relatorio INSERT has no column list, so its 15 values must follow the table's column order.
    ''' That is the same count as the 15-column list used in 1495Parte2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 224)")
        str.AppendLine("Insert Into Relatorio Values(1,224,32,'RelAbastecimento16PDV5.rpt','Funcionário',NULL,1,NULL,NULL,0,NULL,NULL,NULL,NULL,NULL)")
        str.AppendLine("")
        str.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 224 And Ds_LocalRelatorio = 'PDV')")
        str.AppendLine("Insert Into LocalRelatorioMostrado Values(1,224,'PDV','Combustiveis vendidos',1,0)")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Adds an image column to ClienteFidelidade and creates the DesbloqueioBico and MenuTWC tables
    ''' with their indexes. The foreign keys are added last, after both tables exist. They reference
    ''' EmpresaUsuaria, CartaoRfId and Bico, which must already exist with the columns named.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("ALTER TABLE ClienteFidelidade")
        str.AppendLine("ADD Im_Etiqueta Image NULL")
        str.AppendLine("")
        str.AppendLine("CREATE TABLE DesbloqueioBico(")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Cd_DesbloqueioBico   bigint  NOT NULL ,")
        str.AppendLine("	Ds_IdentificacaoCartaoFrentista varchar(16)  NULL ,")
        str.AppendLine("	Ds_IdentificacaoCartaoCliente varchar(16)  NULL ,")
        str.AppendLine("	Cd_Bico              tinyint  NULL ,")
        ' numeric(6,3) holds at most 999.999 litres, and Vl_Total's numeric(6,2) holds at most
        ' 9999.99. A larger value makes the INSERT fail with an overflow error.
        str.AppendLine("	Qt_Litros            numeric(6,3)  NULL ,")
        str.AppendLine("	Vl_Total             numeric(6,2)  NULL ,")
        ' Each key starts with Cd_PessoaUsuaria, so DesbloqueioBico codes only need to be unique
        ' within one company.
        str.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_DesbloqueioBico ASC))")
        str.AppendLine("")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF1DesbloqueioBico ON DesbloqueioBico( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC)")
        str.AppendLine("")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF2DesbloqueioBico ON DesbloqueioBico( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Ds_IdentificacaoCartaoFrentista  ASC)")
        str.AppendLine("")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF3DesbloqueioBico ON DesbloqueioBico( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Ds_IdentificacaoCartaoCliente  ASC)")
        str.AppendLine("")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF4DesbloqueioBico ON DesbloqueioBico( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_Bico               ASC)")
        str.AppendLine("")
        str.AppendLine("CREATE TABLE MenuTWC( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Cd_MenuTWC           integer  NOT NULL ,")
        str.AppendLine("	Ds_CamposMenuTWC     varchar(200)  NOT NULL ,")
        str.AppendLine("	Ic_Sincronizado      bit  NULL ,")
        str.AppendLine("	Ic_Ativo             bit  NULL ,")
        str.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_MenuTWC ASC))")
        str.AppendLine("")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF1MenuTWC ON MenuTWC( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DesbloqueioBico")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DesbloqueioBico")
        ' The frentista and cliente card columns both point at CartaoRfId with a composite key.
        ' Both columns are nullable, and SQL Server does not check a composite foreign key when
        ' any of its columns is NULL, so a row without a card is accepted.
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoCartaoFrentista) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DesbloqueioBico")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoCartaoCliente) REFERENCES CartaoRfId(Cd_PessoaUsuaria,Ds_IdentificadorCartao)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DesbloqueioBico")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Bico) REFERENCES Bico(Cd_PessoaUsuaria,Cd_Bico)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE MenuTWC")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Adds one MenuTWC row per EmpresaUsuaria, with code 1, a fixed field list and Ic_Ativo 0.
    ''' Ic_Sincronizado is left out of the column list, so it is NULL. It needs MenuTWC from
    ''' 1503Parte1 and runs in a separate batch from it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("INSERT INTO MenuTWC (Cd_PessoaUsuaria,Cd_MenuTWC,Ds_CamposMenuTWC,Ic_Ativo)")
        str.AppendLine("SELECT Cd_PessoaUsuaria,")
        str.AppendLine("       1 As Cd_MenuTWC,")
        str.AppendLine("       'RFID FRENTISTA, RFID CLIENTE, BICO, QUANTIDADE E VALOR' As Ds_CamposMenuTWC,")
        str.AppendLine("       0 As Ic_Ativo")
        str.AppendLine("FROM   EmpresaUsuaria")
        str.AppendLine("")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Moves report 241 to filter 27 for every company. It then rewrites Ds_CamposMenuTWC on every
    ''' MenuTWC row, including the rows inserted by 1503Parte2, and widens Ds_Chave to varchar(200)
    ''' NULL in both sync tables.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1SQL() As String
        Dim str As New StringBuilder()

        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Cd_FiltroRelatorio = 27")
        str.AppendLine("WHERE  Cd_Relatorio = 241 ")
        str.AppendLine("")
        str.AppendLine("UpDate MenuTWC")
        str.AppendLine("Set    Ds_CamposMenuTWC = 'CLIENTE FIDELIDADE'")
        str.AppendLine("")
        ' ALTER COLUMN keeps the existing data when every value fits the new type, and a
        ' 200-character varchar with NULL allowed accepts any value that already fits the column.
        str.AppendLine("ALTER TABLE Sincronizacao")
        str.AppendLine("ALTER COLUMN Ds_Chave Varchar(200) NULL")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE LogSincronizacao")
        str.AppendLine("ALTER COLUMN Ds_Chave Varchar(200) NULL")
        str.AppendLine("")

        Return str.ToString()
    End Function

#End Region

End Class
