' Builds parts 4 to 9 of one database upgrade as plain T-SQL text; each shared function appends
' lines to a StringBuilder and returns the string without running it. Most statements sit behind
' an If Not Exists test on table data, INFORMATION_SCHEMA views or sys.indexes, so running a part
' again skips what is already in place. The parts must run in order: part 4 seeds a loyalty
' administrator with its receipt type and program, part 7 creates the table that links products to
' programs, and part 8 fills that table by finding the program by name. Parts 5, 6 and 9 rely on
' nothing the other parts here create; they add user permission columns, synchronization tables
' and report entries.
Imports System.Text
Imports BriviLio.Valor.Comum

Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4SQL() As String


        ' AppendLine ends each fragment with a newline, so every SQL line stays separate, and the
        ' empty appends only add blank separator lines that the server ignores.
        Dim comando As StringBuilder = New StringBuilder()

        comando.AppendLine("Declare @CdPessoa As int")
        comando.AppendLine("")
        ' The two If statements below test the same tax-id condition with opposite outcomes, so
        ' exactly one of them assigns @CdPessoa. For a new person it takes the next code after the
        ' current maximum, so a highest Cd_Pessoa of 499 gives 500. For an existing person it
        ' takes the stored code, so the later inserts point at the row that is already there.
        comando.AppendLine("If Not Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        comando.AppendLine("Set @CdPessoa = (Select Max(Cd_Pessoa) + 1  From Pessoa)   ")
        comando.AppendLine("")
        comando.AppendLine("If Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        comando.AppendLine("Set @CdPessoa = (Select Cd_Pessoa  From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        comando.AppendLine("")
        ' A T-SQL If without BEGIN...END governs only the single statement after it, here the
        ' INSERT, so a statement added after the INSERT would run unconditionally. The same holds
        ' for every guarded statement in these parts.
        comando.AppendLine("If Not Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        comando.AppendLine("INSERT INTO Pessoa")
        comando.AppendLine("           (Cd_Pessoa")
        comando.AppendLine("           ,Cd_CgcCpf")
        comando.AppendLine("           ,Cd_EpCob")
        comando.AppendLine("           ,Cd_Ep")
        comando.AppendLine("           ,Cd_IEstRg")
        comando.AppendLine("           ,Cd_Telefone")
        comando.AppendLine("           ,No_TipoPessoa")
        comando.AppendLine("           ,Dt_FundNasc")
        comando.AppendLine("           ,Nm_Pessoa")
        comando.AppendLine("           ,Nm_Fantasia")
        comando.AppendLine("           ,Nm_Filiacao")
        comando.AppendLine("           ,Fl_IssRetido")
        comando.AppendLine("           ,No_Imovel")
        comando.AppendLine("           ,Ds_ComplementoCob")
        comando.AppendLine("           ,No_ImovelCob")
        comando.AppendLine("           ,Cd_Bairro")
        comando.AppendLine("           ,Cd_BairroCob")
        comando.AppendLine("           ,Cd_CidadeCob")
        comando.AppendLine("           ,Cd_UfCob")
        comando.AppendLine("           ,Cd_UF")
        comando.AppendLine("           ,Cd_Cidade")
        comando.AppendLine("           ,Dt_Inclusao")
        comando.AppendLine("           ,Cd_IMunicipal")
        comando.AppendLine("           ,Ds_Complemento")
        comando.AppendLine("           ,No_ChecksumPAF")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_Atualizacao")
        comando.AppendLine("           ,No_BDFezAtualizacao")
        comando.AppendLine("           ,Cd_TipoLogradouro")
        comando.AppendLine("           ,Cd_TipoLogradouroCob")
        comando.AppendLine("           ,Nm_Logradouro")
        comando.AppendLine("           ,Nm_LogradouroCob")
        comando.AppendLine("           ,Ds_PontoDeReferencia")
        comando.AppendLine("           ,Nm_EMail")
        comando.AppendLine("           ,Im_Pessoa)")
        comando.AppendLine("     VALUES")
        ' Values are matched to the column list above by position only, so adding or removing a
        ' column means editing the same position in both lists.
        comando.AppendLine("           (@CdPessoa")
        comando.AppendLine("           ,'34.057.171/0001-79'")
        comando.AppendLine("           ,'74690-540'")
        comando.AppendLine("           ,'74690-540'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,'(62) 5555-0100/ (62) 5555-0101/(   )     -    -'")
        comando.AppendLine("           ,2")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,'POSTOAKI DESENVOLVIMENTO TECNOLOGICO LTDA'")
        comando.AppendLine("           ,'POSTO AKI'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,122")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,122")
        comando.AppendLine("           ,2281")
        comando.AppendLine("           ,2281")
        comando.AppendLine("           ,2174")
        comando.AppendLine("           ,10")
        comando.AppendLine("           ,10")
        comando.AppendLine("           ,2174")
        comando.AppendLine("           ,'28/06/2019'")
        comando.AppendLine("           ,5208707")
        comando.AppendLine("           ,'QUADRA28 LOTE 21'")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,81")
        comando.AppendLine("           ,81")
        comando.AppendLine("           ,'R29'")
        comando.AppendLine("           ,'R29'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,'contato@fidelidade.example'")
        comando.AppendLine("           ,NULL)")
        comando.AppendLine("")
        ' The administrator's key is the person code itself, so AdministradoraFidelidade and
        ' Pessoa share one key value. Because the check uses that key, a rerun finds the row from
        ' the first run and skips the insert.
        comando.AppendLine("If Not Exists(Select * From AdministradoraFidelidade Where  Cd_AdministradoraFidelidade = @CdPessoa)")
        comando.AppendLine("INSERT INTO AdministradoraFidelidade")
        comando.AppendLine("           (Cd_AdministradoraFidelidade")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_Atualizacao")
        comando.AppendLine("           ,No_BDFezAtualizacao)")
        comando.AppendLine("VALUES")
        comando.AppendLine("           (@CdPessoa")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,1)")
        comando.AppendLine("")
        ' Mode 11 is checked by its code alone, so an existing row with code 11 is kept exactly as
        ' it is and nothing is overwritten. The receipt type inserted below refers to this code.
        comando.AppendLine("If Not Exists(Select * From ModoAutorizacaoRecebimento Where  Cd_ModoAutorizacaoRecebimento = 11)")
        comando.AppendLine("INSERT INTO ModoAutorizacaoRecebimento")
        comando.AppendLine("           (Cd_ModoAutorizacaoRecebimento")
        comando.AppendLine("           ,Ds_ModoAutorizacaoRecebimento")
        comando.AppendLine("           ,Ds_CaminhoRequisicao")
        comando.AppendLine("           ,Ds_CaminhoResposta")
        comando.AppendLine("           ,Ic_Sincronizado)")
        comando.AppendLine("     VALUES")
        comando.AppendLine("           (11")
        comando.AppendLine("           ,'POSTOAKI'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,0)")
        comando.AppendLine("")
        ' The receipt type is keyed by the fixed code 193, which the program insert at the end of
        ' this batch refers to. As with mode 11, an existing row 193 is left untouched.
        comando.AppendLine("If Not Exists(Select * From TipoRecebimento Where  Cd_TipoRecebimento = 193)")
        comando.AppendLine("INSERT INTO TipoRecebimento")
        comando.AppendLine("           (Cd_TipoRecebimento")
        comando.AppendLine("           ,Nm_TipoRecebimento")
        comando.AppendLine("           ,Fl_DigCmc7")
        comando.AppendLine("           ,Fl_DigBanco")
        comando.AppendLine("           ,Fl_DigAgencia")
        comando.AppendLine("           ,Fl_DigConta")
        comando.AppendLine("           ,Fl_DigNumero")
        comando.AppendLine("           ,Fl_DigOperacao")
        comando.AppendLine("           ,Fl_AceitarValorNegativo")
        comando.AppendLine("           ,Fl_AceitarValorPositivo")
        comando.AppendLine("           ,Fl_AceitarDataFutura")
        comando.AppendLine("           ,Fl_AceitarDataAtual")
        comando.AppendLine("           ,Fl_AceitarDataPassada")
        comando.AppendLine("           ,Fl_AceitarDuplicidade")
        comando.AppendLine("           ,Fl_AvisarParaAnotaNumero")
        comando.AppendLine("           ,Fl_DisCobranca")
        comando.AppendLine("           ,Fl_DisParaSuprimento")
        comando.AppendLine("           ,Fl_eCheque")
        comando.AppendLine("           ,Fl_SomarNoFaturamento")
        comando.AppendLine("           ,Nm_Mensagem")
        comando.AppendLine("           ,No_TipoPagamento")
        comando.AppendLine("           ,No_TipoVencimento")
        comando.AppendLine("           ,Fl_PermitirTrocoNaVenda")
        comando.AppendLine("           ,Ic_ExigirRecebimentoMesmoValorCompra")
        comando.AppendLine("           ,Vl_AdmitidoDiferencaValorCompraERecebimento")
        comando.AppendLine("           ,Fl_eCartaFrete")
        comando.AppendLine("           ,Fl_eValeTrocoCartaFrete")
        comando.AppendLine("           ,Fl_eChequeTroco")
        comando.AppendLine("           ,Fl_PermitidoTroco")
        comando.AppendLine("           ,No_SequenciaColunaRelatorioRecebimentos")
        comando.AppendLine("           ,Fl_eTransferenciaBanco")
        comando.AppendLine("           ,Fl_eChequeTrocoRetornado")
        comando.AppendLine("           ,Ds_CadastroECF")
        comando.AppendLine("           ,Cd_BandeiraCartao")
        comando.AppendLine("           ,Cd_GrupoTipoRecebimento")
        comando.AppendLine("           ,Ic_EHaverEmitido")
        comando.AppendLine("           ,Ic_EHaverRecebido")
        comando.AppendLine("           ,Ic_eGeradoDeTefOuTecban")
        comando.AppendLine("           ,No_ChecksumPAF")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_Atualizacao")
        comando.AppendLine("           ,Ic_PermitirSomenteUmCombustivelPorCupom")
        comando.AppendLine("           ,No_BDFezAtualizacao")
        comando.AppendLine("           ,Ic_EResgateFidelidade")
        comando.AppendLine("           ,Cd_AdministradoraFidelidade")
        comando.AppendLine("           ,No_FormaPagamentoNfe")
        comando.AppendLine("           ,No_TipoIntegracaoRecebimento")
        comando.AppendLine("           ,Cd_ModoAutorizacaoRecebimento")
        comando.AppendLine("           ,Ic_AceitoPOS")
        comando.AppendLine("           ,Cd_PessoaUsuaria)")
        comando.AppendLine("     VALUES")
        ' These values are positional against the long column list above, and each 0 or 1 lines up
        ' with one Fl_ or Ic_ column. The two lists must keep the same length and order, otherwise
        ' flags silently shift into the wrong columns.
        comando.AppendLine("           (193")
        comando.AppendLine("           ,'POSTOAKI'")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,4")
        comando.AppendLine("           ,2")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,4")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,'FIDELIDADE'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,7")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        ' Ties the receipt type to the administrator row inserted above. The insert order of
        ' administrator, mode, receipt type and then program creates each referenced row before
        ' the row that points to it.
        comando.AppendLine("           ,@CdPessoa")
        comando.AppendLine("           ,99")
        comando.AppendLine("           ,2")
        ' Matches the mode code 11 inserted earlier in this batch.
        comando.AppendLine("           ,11")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,1)")
        comando.AppendLine("")
        ' The check is on the administrator, not on the program name, so any existing program for
        ' this administrator prevents the insert, whatever that program is called.
        comando.AppendLine("If Not Exists(Select * From ProgramaFidelidadeAdministradora Where Cd_AdministradoraFidelidade = @CdPessoa)")
        comando.AppendLine("INSERT INTO ProgramaFidelidadeAdministradora")
        comando.AppendLine("           (Cd_PessoaUsuaria")
        comando.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        comando.AppendLine("           ,Cd_AdministradoraFidelidade")
        comando.AppendLine("           ,Nm_ProgramaFidelidadeAdministradora")
        comando.AppendLine("           ,Cd_ConPag")
        comando.AppendLine("           ,No_ProtocoloAutorizacao")
        comando.AppendLine("           ,Ds_IP")
        comando.AppendLine("           ,No_Porta")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_Atualizacao")
        comando.AppendLine("           ,No_BDFezAtualizacao")
        comando.AppendLine("           ,Ds_SenhaEmpresaUsuariaCripto")
        comando.AppendLine("           ,Cd_TipoRecebimento")
        comando.AppendLine("           ,Ds_Url")
        comando.AppendLine("           ,Ds_ChaveLoja")
        comando.AppendLine("           ,Ic_UtilizaAcumulo")
        comando.AppendLine("           ,Ic_UtilizaResgateComoRecebimento")
        comando.AppendLine("           ,Tx_CustoAcumuloFidelidadeAdministradora")
        comando.AppendLine("           ,Tx_CustoResgateFidelidadeAdministradora")
        comando.AppendLine("           ,Qt_AcumuloPermitidoPorDia")
        comando.AppendLine("           ,Qt_AcumuloPermitidoPorMes")
        comando.AppendLine("           ,Qt_MaximaDeItemPermitido)")
        comando.AppendLine("VALUES")
        ' The program is stored for company code 1. Part 8 reads the company back from this row,
        ' so product links are made only for that company.
        comando.AppendLine("           (1")
        ' The next program key is computed inline as the highest existing key plus one, with
        ' IsNull turning an empty table's NULL maximum into 0. Existing keys 1, 2 and 5 give 6,
        ' and an empty table gives 1.
        comando.AppendLine("           ,(Select IsNULL(Max(Cd_ProgramaFidelidadeAdministradora),0) + 1  From ProgramaFidelidadeAdministradora)")
        comando.AppendLine("           ,@CdPessoa")
        ' Part 8 finds this program only by this name, so the literal here and the ones in part 8
        ' must stay identical.
        comando.AppendLine("           ,'POSTOAKI'")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,3")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,1")
        comando.AppendLine("           ,NULL")
        ' Links the program to receipt type 193, which is inserted above in the same batch.
        comando.AppendLine("           ,193")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,NULL")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,0")
        comando.AppendLine("           ,2")
        comando.AppendLine("           ,20")
        comando.AppendLine("           ,2)")
        comando.AppendLine("")

        ' Assigning to the function name sets the value the function returns.
        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4SQL = comando.ToString()

    End Function

    ''' <summary>
    ''' Adds four nullable varchar(1) columns to Usuario. Because they allow NULL, existing rows
    ''' need no default and simply hold NULL until a value is set. Each column has its own guard, so
    ''' after a partly applied earlier run only the missing columns are added.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5SQL() As String

        Dim comando As StringBuilder = New StringBuilder()

        ' COLUMNS is filtered by both table and column name, so the ALTER below runs only when
        ' this exact column is absent.
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_IncluirFechamentoCartao')")
        comando.AppendLine("ALTER TABLE Usuario")
        comando.AppendLine("ADD Ic_IncluirFechamentoCartao varchar(1)  NULL")
        comando.AppendLine("")
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_AlterarFechamentoCartao')")
        comando.AppendLine("ALTER TABLE Usuario")
        comando.AppendLine("ADD Ic_AlterarFechamentoCartao varchar(1)  NULL")
        comando.AppendLine("")
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ConsultarFechamentoCartao')")
        comando.AppendLine("ALTER TABLE Usuario")
        comando.AppendLine("ADD Ic_ConsultarFechamentoCartao varchar(1)  NULL")
        comando.AppendLine("")
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ExcluirFechamentoCartao')")
        comando.AppendLine("ALTER TABLE Usuario")
        comando.AppendLine("ADD Ic_ExcluirFechamentoCartao varchar(1)  NULL")
        comando.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5SQL = comando.ToString()

    End Function

    ''' <summary>
    ''' Creates two synchronization tables with primary keys, adds a flag to Parametro and seeds a
    ''' sequencer row. Every step has its own existence check, so the part can run again without
    ''' error.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6SQL() As String

        Dim comando As StringBuilder = New StringBuilder()

        ' Filtering COLUMNS by table name alone serves as a table-existence test. Any existing
        ' table has at least one column row, so the CREATE is skipped once the table is there.
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='LogSincronizacaoAdministradoraFidelidade')")
        comando.AppendLine("CREATE TABLE LogSincronizacaoAdministradoraFidelidade ( ")
        comando.AppendLine("    Id_SincronizacaoAdministradoraFidelidade bigint  NOT NULL ,")
        comando.AppendLine("    Nm_Tabela            varchar(100)  NULL ,")
        comando.AppendLine("    Hr_Sincronizacao     datetime  NULL ,")
        comando.AppendLine("    Ds_Chave             varchar(50)  NULL)")
        comando.AppendLine("")
        ' The primary key is added without a name, so the server generates one. That is why the
        ' guard looks for any PRIMARY KEY constraint on the table rather than for a specific
        ' constraint name.
        comando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'LogSincronizacaoAdministradoraFidelidade'")
        comando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        comando.AppendLine("BEGIN")
        comando.AppendLine("    ALTER TABLE LogSincronizacaoAdministradoraFidelidade")
        comando.AppendLine("    ADD  PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade ASC)")
        comando.AppendLine("End")
        comando.AppendLine("")
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='SincronizacaoAdministradoraFidelidade')")
        comando.AppendLine("CREATE TABLE SincronizacaoAdministradoraFidelidade( ")
        ' This table uses the same column names as the log table, but its id is int rather than
        ' bigint and Nm_Tabela may not be NULL.
        comando.AppendLine("    Id_SincronizacaoAdministradoraFidelidade integer  NOT NULL ,")
        comando.AppendLine("    Nm_Tabela            varchar(100)  NOT NULL ,")
        comando.AppendLine("    Hr_Sincronizacao     datetime  NULL ,")
        comando.AppendLine("    Ds_Chave             varchar(50)  NULL )")
        comando.AppendLine("")
        comando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'SincronizacaoAdministradoraFidelidade'")
        comando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        comando.AppendLine("BEGIN")
        comando.AppendLine("   ALTER TABLE SincronizacaoAdministradoraFidelidade")
        comando.AppendLine("    ADD  PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade ASC)")
        comando.AppendLine("End")
        comando.AppendLine("")
        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='Parametro' And COLUMN_NAME = 'Ic_UtilizaSincronizacaoAdministradoraFidelidade')")
        comando.AppendLine("ALTER TABLE Parametro")
        ' With bit NULL, existing Parametro rows hold NULL, neither on nor off, until a value is
        ' written.
        comando.AppendLine("ADD Ic_UtilizaSincronizacaoAdministradoraFidelidade bit NULL")
        comando.AppendLine("")
        ' Seeds a counter row named after the id column that both tables use, starting at 1. The
        ' guard keeps an existing counter from being reset to 1 on a rerun.
        comando.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo ='Id_SincronizacaoAdministradoraFidelidade')")
        comando.AppendLine("INSERT INTO SequenciadorGeral (Nm_Atributo,No_Sequencial) VALUES ('Id_SincronizacaoAdministradoraFidelidade', 1)")
        comando.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6SQL = comando.ToString()

    End Function

    ''' <summary>
    ''' Creates the table that links products to loyalty programs, with its primary key, two indexes
    ''' and two foreign keys. Part 8 inserts into this table, so this part must run before it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7SQL() As String

        Dim comando As StringBuilder = New StringBuilder()

        comando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='ProdutoProgramaFidelidadeAdministradora')")
        comando.AppendLine("CREATE TABLE ProdutoProgramaFidelidadeAdministradora( ")
        comando.AppendLine("    Cd_PessoaUsuaria     int  NOT NULL ,")
        comando.AppendLine("    Cd_Produto           int  NOT NULL ,")
        comando.AppendLine("    Cd_ProgramaFidelidadeAdministradora int  NOT NULL ,")
        comando.AppendLine("    Ds_ModalidadeProduto varchar(50)  NOT NULL )")
        comando.AppendLine("")
        comando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        comando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ProdutoProgramaFidelidadeAdministradora'")
        comando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        comando.AppendLine("BEGIN")
        comando.AppendLine("    ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        ' The composite key lets a product appear only once per program and company. Part 8's Not
        ' Exists test checks the same three columns, so rerunning part 8 never collides with this
        ' key.
        comando.AppendLine("    ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Cd_ProgramaFidelidadeAdministradora ASC)")
        comando.AppendLine("End")
        comando.AppendLine("")
        ' sys.indexes is searched by name only, across all tables, so an index with this name
        ' anywhere in the database causes the creation to be skipped.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1ProdutoProgramaFidelidadeAdministradora')")
        comando.AppendLine("CREATE INDEX XIF1ProdutoProgramaFidelidadeAdministradora ON ProdutoProgramaFidelidadeAdministradora( ")
        ' Each of the two indexes covers the columns of one foreign key below, in the same order.
        comando.AppendLine("    Cd_PessoaUsuaria      ASC,")
        comando.AppendLine("    Cd_Produto            ASC)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2ProdutoProgramaFidelidadeAdministradora')")
        comando.AppendLine("CREATE INDEX XIF2ProdutoProgramaFidelidadeAdministradora ON ProdutoProgramaFidelidadeAdministradora( ")
        comando.AppendLine("    Cd_PessoaUsuaria      ASC,")
        comando.AppendLine("    Cd_ProgramaFidelidadeAdministradora  ASC)")
        comando.AppendLine("")
        ' The referenced column pairs must form a primary key or unique constraint in Produto and
        ' in ProgramaFidelidadeAdministradora, as SQL Server requires for any foreign key.
        comando.AppendLine("ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        comando.AppendLine("    ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto) REFERENCES Produto(Cd_PessoaUsuaria,Cd_Produto)")
        comando.AppendLine("")
        comando.AppendLine("ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        comando.AppendLine("    ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora) REFERENCES ProgramaFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora)")
        comando.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7SQL = comando.ToString()

    End Function

    ''' <summary>
    ''' Fills the link table for every product that the program's company sells at the pump and that
    ''' is not linked yet. The INSERT has no column list, so
    ''' the SELECT order must match the table's column order from Parte7: company, product, program,
    ''' modality.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8SQL() As String

        Dim comando As StringBuilder = New StringBuilder()

        comando.AppendLine("INSERT INTO  ProdutoProgramaFidelidadeAdministradora")
        comando.AppendLine("SELECT Cd_PessoaUsuaria,")
        comando.AppendLine("       Cd_Produto,")
        ' Expects exactly one program named 'POSTOAKI'. With none, no row is inserted. With more
        ' than one, the subquery raises an error.
        comando.AppendLine("       (Select Cd_ProgramaFidelidadeAdministradora From ProgramaFidelidadeAdministradora Where Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI') As Cd_ProgramaFidelidadeAdministradora,")
        ' Maps product codes 1 to 5 to fixed modality texts and every other code to 'OUTRO'. For
        ' example, product 3 gets 'GASOLINA' and product 12 gets 'OUTRO'.
        comando.AppendLine("       (Case Cd_Produto")
        comando.AppendLine("             When 1 Then 'DIESEL'")
        comando.AppendLine("             When 2 Then 'DIESE_S10_ADITIVADO'")
        comando.AppendLine("             When 3 Then 'GASOLINA'")
        comando.AppendLine("             When 4 Then 'GASOLINA_ADITIVADA'")
        comando.AppendLine("             When 5 Then 'ETANOL'")
        comando.AppendLine("             Else 'OUTRO'")
        comando.AppendLine("       End) As Ds_ModalidadeProduto")
        comando.AppendLine("FROM   Produto")
        comando.AppendLine("WHERE  Fl_VendBomba <> 0")
        ' The company comes from the program row, which part 4 stores with company code 1. If that
        ' program is missing, this comparison is against NULL and filters out every product.
        comando.AppendLine("       And Produto.Cd_PessoaUsuaria = (Select Cd_PessoaUsuaria From ProgramaFidelidadeAdministradora Where Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI')")
        ' Skips products already linked to this program, so a rerun adds only new pump products.
        ' With three such products and two already linked, one row is inserted.
        comando.AppendLine("       And Not Exists(Select * From ProdutoProgramaFidelidadeAdministradora PP Where PP.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And PP.Cd_Produto = Produto.Cd_Produto And PP.Cd_ProgramaFidelidadeAdministradora = (Select Cd_ProgramaFidelidadeAdministradora From ProgramaFidelidadeAdministradora Where Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI'))")
        comando.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8SQL = comando.ToString()

    End Function

    ''' <summary>
    ''' Changes report 233 and registers report 314, together with where it is shown, for every
    ''' company that lacks it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9SQL() As String

        Dim comando As StringBuilder = New StringBuilder()

        comando.AppendLine("UPDATE Relatorio")
        ' There is no company filter, so every company's row for report 233 gets 64, the same
        ' value that report 314 is given below.
        comando.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 64")
        comando.AppendLine("WHERE Cd_Relatorio = 233")
        comando.AppendLine("")
        ' Renames report 233 in every place and for every company under which it is listed.
        comando.AppendLine("UPDATE LocalRelatorioMostrado")
        comando.AppendLine("SET   Ds_Relatorio = 'Recebiveis Cartões -  Analítico'")
        comando.AppendLine("WHERE Cd_Relatorio = 233")
        ' The server reads this line as a T-SQL comment because it starts with two dashes, so it
        ' only separates the updates from the inserts.
        comando.AppendLine("----------------------------------------------------------")
        ' The guard asks whether any company already has report 314. If even one does, the whole
        ' insert below is skipped, so on that run no other company gets the report either.
        comando.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 314)")
        comando.AppendLine("INSERT INTO Relatorio")
        comando.AppendLine("           (Cd_PessoaUsuaria")
        comando.AppendLine("           ,Cd_Relatorio")
        comando.AppendLine("           ,Cd_FiltroRelatorio")
        comando.AppendLine("           ,Nm_ArquivoRelatorio")
        comando.AppendLine("           ,Ds_Agrupamento")
        comando.AppendLine("           ,Ds_Aplicacao")
        comando.AppendLine("           ,Ic_Ativo")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_Atualizacao")
        comando.AppendLine("           ,No_BDFezAtualizacao")
        comando.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        comando.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        comando.AppendLine("           ,Ic_ExigirSincronizacao")
        comando.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        comando.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        comando.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        comando.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Values follow the column list by position. 64 lands in No_ExecutarAntesChamadaRelatorio,
        ' matching report 233, and 'DtInicial,DtFinal' lands in Ds_CamposFiltrosObrigatorio, the
        ' second-to-last column.
        comando.AppendLine("           314,1,'MovimentoDiarioRecebivelCartao02.rpt','Bandeira','-',1,0,NULL,0,64,0,0,NULL,'DtInicial,DtFinal',NULL")
        comando.AppendLine("FROM       EmpresaUsuaria")
        ' The LEFT JOIN together with the IS NULL filter keeps only companies that have no report
        ' 314 yet. With three companies and none holding it, three rows are inserted.
        comando.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        comando.AppendLine("                    And Cd_Relatorio = 314")
        comando.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        comando.AppendLine("")
        ' This follows the same pattern for the display entry, but both the guard and the join
        ' also match Ds_LocalRelatorio. An entry for report 314 under any other place therefore
        ' does not count as existing.
        comando.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 314 And Ds_LocalRelatorio ='Recebimento')")
        comando.AppendLine("INSERT INTO LocalRelatorioMostrado")
        comando.AppendLine("           (Cd_PessoaUsuaria")
        comando.AppendLine("           ,Cd_Relatorio")
        comando.AppendLine("           ,Ds_LocalRelatorio")
        comando.AppendLine("           ,Ds_Relatorio")
        comando.AppendLine("           ,Ic_UtilizadoSistema01")
        comando.AppendLine("           ,Ic_UtilizadoSistema05)")
        comando.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        comando.AppendLine("           314,'Recebimento','Recebiveis Cartões - Sintético',1,1")
        comando.AppendLine("FROM       EmpresaUsuaria")
        ' Every company without the entry gets one row, with both usage flags set to 1 by the
        ' values above.
        comando.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        comando.AppendLine("                    And Cd_Relatorio = 314")
        comando.AppendLine("                    And Ds_LocalRelatorio = 'Recebimento'")
        comando.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        comando.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9SQL = comando.ToString()

    End Function

End Class
