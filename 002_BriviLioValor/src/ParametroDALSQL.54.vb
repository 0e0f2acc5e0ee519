' Builds SQL Server batches that move the database schema and seed data forward to specific
' program versions, one function per version and part. Each function appends lines to a
' StringBuilder and returns the text; running it, transactions and binding @CdPessoaUsuaria are up
' to the caller. The functions share no state, but the data links them: report 295 is copied from
' rows of report 294, so 294 must exist first. Most inserts and schema changes are guarded with If
' Not Exists or a Not Exists filter, so running a batch again adds no duplicate rows, columns or
' indexes.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualizações de estrutura"

    ''' <summary>
    ''' Renames report filter 5 to 'Data' and then registers report 294 with that filter for every
    ''' EmpresaUsuaria row. The final UPDATE has no WHERE, so every Parametro row gets the minimum
    ''' version 1562.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("UPDATE FiltroRelatorio")
        Sql.AppendLine("SET    Nm_FiltroRelatorio = 'Data'")
        Sql.AppendLine("      ,Ds_FiltroRelatorio = 'Data'")
        Sql.AppendLine("WHERE  Cd_FiltroRelatorio = 5")
        Sql.AppendLine("")
        ' The INSERT has no column list, so the SELECT columns must match the column order of
        ' Relatorio exactly. The Not Exists guard checks Cd_Relatorio 294 across all companies,
        ' not per company. If any company already has the report, this statement inserts nothing
        ' for any company.
        Sql.AppendLine("INSERT INTO Relatorio")
        Sql.AppendLine("SELECT EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("      ,294 As Cd_Relatorio")
        Sql.AppendLine("      ,5 As Cd_FiltroRelatorio")
        Sql.AppendLine("      ,'RelEstoqueProdutosST.rpt' As Nm_ArquivoRelatorio")
        Sql.AppendLine("      ,'Grupo de produto' As Ds_Agrupamento")
        Sql.AppendLine("      ,NULL As Ds_Aplicacao")
        Sql.AppendLine("      ,1 As Ic_Ativo")
        Sql.AppendLine("      ,0 As Ic_Sincronizado")
        Sql.AppendLine("      ,0 As No_Atualizacao")
        Sql.AppendLine("      ,0 As No_BDFezAtualizacao")
        Sql.AppendLine("      ,1 As No_ExecutarAntesChamadaRelatorio")
        Sql.AppendLine("      ,0 As Ic_AlertarSobreFechamentoDiarioAtrasado")
        Sql.AppendLine("      ,0 As Ic_ExigirSincronizacao")
        Sql.AppendLine("      ,NULL As Ds_CamposFiltrosDesabilitar")
        ' DtInicial is the only field listed in Ds_CamposFiltrosObrigatorio for this report.
        Sql.AppendLine("      ,'DtInicial' As Ds_CamposFiltrosObrigatorio")
        Sql.AppendLine("      ,NULL As Ds_CampoFiltroNaoAtribuirParametro")
        Sql.AppendLine("FROM   EmpresaUsuaria")
        Sql.AppendLine("WHERE  Not Exists(select * from Relatorio where Cd_Relatorio = 294)")
        Sql.AppendLine("")
        ' Uses the same table-wide guard as the Relatorio insert above. The report is listed under
        ' 'Apuracao ST' with both system flags set to 1.
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("SELECT EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("      ,294 As Cd_Relatorio")
        Sql.AppendLine("      ,'Apuracao ST' As Ds_LocalRelatorio")
        Sql.AppendLine("      ,'Estoque Produtos ST' As Ds_Relatorio")
        Sql.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        Sql.AppendLine("      ,1 As Ic_UtilizadoSistema05")
        Sql.AppendLine("FROM   EmpresaUsuaria")
        Sql.AppendLine("WHERE  Not Exists(select * from LocalRelatorioMostrado where Cd_Relatorio = 294)")
        Sql.AppendLine("")
        Sql.AppendLine("UpDate Parametro")
        Sql.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial5  = 1562")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    ''' <summary>
    ''' Seeds the No_SangriaNaoRegistrada sequencer with four positional values of 1, then changes
    ''' Cd_ProdutoFornecedor to Varchar(50) Not NULL.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("If Not Exists(Select * From   SequenciadorGeral  Where  Nm_Atributo = 'No_SangriaNaoRegistrada')")
        Sql.AppendLine("Insert Into SequenciadorGeral Values('No_SangriaNaoRegistrada',1,1,1,1)")
        Sql.AppendLine("")

        ' This ALTER has no existence check, so it runs every time the batch runs. SQL Server
        ' rejects it if any existing row holds NULL or a value longer than 50 characters.
        Sql.AppendLine("Alter Table ProdutoFornecedor")
        Sql.AppendLine("Alter Column Cd_ProdutoFornecedor Varchar(50) Not NULL")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    ''' <summary>
    ''' Adds a nonclustered index on Abastecimento keyed by company and Dt_TimeOutMarcadoPOS. The
    ''' INCLUDE columns let queries that filter on those keys read Ic_Baixado, Ic_MarcadoPOS,
    ''' Cd_FuncionarioRecebeu and No_Recebimento from the index alone. Existence is checked by name
    ''' in sys.indexes.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("     -- Faz o Select em uma tabela que não existe")
        Sql.AppendLine("     If Not Exists(Select * From sys.indexes Where object_id = OBJECT_ID('Abastecimento') And name In ('IX_Abastecimento_PessoaUsuaria_TimeOutMarcadoPOS', '<Name of Missing Index, sysname,>'))")
        Sql.AppendLine("     CREATE NONCLUSTERED INDEX [IX_Abastecimento_PessoaUsuaria_TimeOutMarcadoPOS]")
        Sql.AppendLine("     ON Abastecimento (Cd_PessoaUsuaria,Dt_TimeOutMarcadoPOS)")
        Sql.AppendLine("     INCLUDE (Ic_Baixado,Ic_MarcadoPOS,Cd_FuncionarioRecebeu,No_Recebimento)")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    ''' <summary>
    ''' Adds sangria type 4, 'COFRE ELETRONICO', for each company that lacks code 4. It requires an
    ''' identification ('CAPSULA'), allows only cash, and sends cash to destination 3.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        ' The outer If checks the name across the whole table, so once any company has a type with
        ' this name, the whole INSERT is skipped.
        Sql.AppendLine("If Not Exists(Select * From TipoSangria Where Nm_TipoSangria = 'COFRE ELETRONICO')")
        Sql.AppendLine("INSERT INTO TipoSangria ")
        Sql.AppendLine("       (Cd_PessoaUsuaria,Cd_TipoSangria,Nm_TipoSangria,Ic_Ativo,No_DestinoValoresEmEspecie,Ic_PermitidoEspecie,Ic_PermitidoCheque,")
        Sql.AppendLine(vbTab & "     Ic_PermitidoRecebiveis,Ic_ExigirIdentificacao,Ds_Identificacao)")
        Sql.AppendLine("SELECT Cd_PessoaUsuaria")
        Sql.AppendLine("      ,4 As Cd_TipoSangria")
        Sql.AppendLine("      ,'COFRE ELETRONICO' As Nm_TipoSangria")
        ' Ic_Ativo is 1 only when the company's Cd_CgcCpf is in this fixed list; every other
        ' company gets the type inactive.
        Sql.AppendLine("      ,Case When Pessoa.Cd_CgcCpf IN ('00.000.001/0001-01','00.000.002/0001-02','00.000.003/0001-03','00.000.004/0001-04') Then 1")
        Sql.AppendLine(vbTab & "        Else 0")
        Sql.AppendLine(vbTab & "     End As Ic_Ativo")
        Sql.AppendLine("      ,3 As No_DestinoValoresEmEspecie")
        Sql.AppendLine("      ,1 As Ic_PermitidoEspecie")
        Sql.AppendLine("      ,0 As Ic_PermitidoCheque")
        Sql.AppendLine("      ,0 As Ic_PermitidoRecebiveis")
        Sql.AppendLine("      ,1 As Ic_ExigirIdentificacao")
        Sql.AppendLine("      ,'CAPSULA' As Ds_Identificacao")
        Sql.AppendLine("FROM   EmpresaUsuaria")
        ' The INNER JOIN means a company with no matching Pessoa row gets no sangria type.
        Sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("WHERE  NOT EXISTS(SELECT * FROM TipoSangria WHERE Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria And Cd_TipoSangria = 4)")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        ' Dt_Pagamento is added as nullable, so existing Despesa rows need no value.
        Sql.AppendLine("If Not Exists(Select * From   INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Despesa' And COLUMN_NAME  = 'Dt_Pagamento')")
        Sql.AppendLine("Alter Table Despesa")
        Sql.AppendLine("Add Dt_Pagamento datetime NULL")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    ''' <summary>
    ''' Seeds two TipoCTe rows with positional VALUES, each guarded by its Ds_TipoCte text. Running
    ''' the batch again inserts nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("If Not Exists(Select * From TipoCTe Where Ds_TipoCte  = 'TRANSPORTE DE CARGAS')")
        Sql.AppendLine("INSERT INTO TipoCTe VALUES")
        Sql.AppendLine("           (1")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,'TRANSPORTE DE CARGAS'")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,57")
        Sql.AppendLine("           ,1)")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From TipoCTe Where Ds_TipoCte  = 'OUTROS SERVIÇOS')")
        Sql.AppendLine("INSERT INTO TipoCTe VALUES")
        Sql.AppendLine("           (1")
        Sql.AppendLine("           ,2")
        Sql.AppendLine("           ,'OUTROS SERVIÇOS'")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,67")
        Sql.AppendLine("           ,1)")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("If Not Exists(Select * From TipoCTe Where Ds_TipoCte  = 'TRANSPORTE DE CARGAS')")
        Sql.AppendLine("INSERT INTO TipoCTe VALUES")
        Sql.AppendLine("           (1")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,'TRANSPORTE DE CARGAS'")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,57")
        Sql.AppendLine("           ,1)")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From TipoCTe Where Ds_TipoCte  = 'OUTROS SERVIÇOS')")
        Sql.AppendLine("INSERT INTO TipoCTe VALUES")
        Sql.AppendLine("           (1")
        Sql.AppendLine("           ,2")
        Sql.AppendLine("           ,'OUTROS SERVIÇOS'")
        Sql.AppendLine("           ,1")
        Sql.AppendLine("           ,67")
        Sql.AppendLine("           ,1)")
        Sql.AppendLine("")

        ' Copies the company's report 294 row, so a company without 294 gets no 295. For example,
        ' if company 10 has 294 and no 295, one 295 row is inserted; on a second run the Not
        ' Exists check fails and zero rows are inserted.
        Sql.AppendLine("INSERT INTO Relatorio")
        Sql.AppendLine("SELECT Cd_PessoaUsuaria")
        Sql.AppendLine("      ,295 As Cd_Relatorio")
        Sql.AppendLine("      ,7 As Cd_FiltroRelatorio")
        Sql.AppendLine("      ,'RelFichaCadastral.rpt' As Nm_ArquivoRelatorio")
        Sql.AppendLine("      ,'' As Ds_Agrupamento")
        Sql.AppendLine("      ,'' As Ds_Aplicacao")
        Sql.AppendLine("      ,1 As Ic_Ativo")
        Sql.AppendLine("      ,0 As Ic_Sincronizado")
        Sql.AppendLine("      ,0 As No_Atualizacao")
        Sql.AppendLine("      ,0 As No_BDFezAtualizacao")
        Sql.AppendLine("      ,0 As No_ExecutarAntesChamadaRelatorio")
        Sql.AppendLine("      ,0 As Ic_AlertarSobreFechamentoDiarioAtrasado")
        Sql.AppendLine("      ,0 As Ic_ExigirSincronizacao")
        Sql.AppendLine("      ,'' As Ds_CamposFiltrosDesabilitar")
        Sql.AppendLine("      ,'' As Ds_CamposFiltrosObrigatorio")
        Sql.AppendLine("      ,'' As Ds_CampoFiltroNaoAtribuirParametro")
        Sql.AppendLine("FROM   Relatorio")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Relatorio = 294")
        Sql.AppendLine("       And NOT EXISTS (SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria And Cd_Relatorio = 295)")
        Sql.AppendLine("")
        ' Follows the same rule for the display location. The guard also matches Ds_LocalRelatorio
        ' 'ClienteInterno', so a 295 row listed under another location does not block this insert.
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("SELECT Cd_PessoaUsuaria")
        Sql.AppendLine("      ,295 As Cd_Relatorio")
        Sql.AppendLine("      ,'ClienteInterno' As Ds_LocalRelatorio")
        Sql.AppendLine("      ,'Ficha cadastral do cliente' As Ds_Relatorio")
        Sql.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        Sql.AppendLine("      ,0 As Ic_UtilizadoSistema05")
        Sql.AppendLine("FROM   LocalRelatorioMostrado")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Relatorio = 294")
        Sql.AppendLine("       And NOT EXISTS (SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria And Cd_Relatorio = 295 And Ds_LocalRelatorio = 'ClienteInterno')")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

    ''' <summary>
    ''' Seeds the No_CTe and Cd_ServicoTransporte sequencers with four positional 1 values each, the
    ''' same layout as No_SangriaNaoRegistrada. Each is guarded by Nm_Atributo.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1SQL() As String
        Dim Sql As StringBuilder = New StringBuilder()
        Sql.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'No_CTe')")
        Sql.AppendLine("Insert Into SequenciadorGeral Values('No_CTe',1,1,1,1)")
        Sql.AppendLine("")

        Sql.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'Cd_ServicoTransporte')")
        Sql.AppendLine("Insert Into SequenciadorGeral Values('Cd_ServicoTransporte',1,1,1,1)")
        Sql.AppendLine("")
        Return Sql.ToString()
    End Function

#End Region

End Class
