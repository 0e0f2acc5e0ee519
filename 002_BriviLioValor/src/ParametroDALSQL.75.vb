' Builds the T-SQL text for several numbered steps of one database structure update, each Friend
' Shared function returning one script string that a StringBuilder assembles line by line. Most
' statements sit behind existence checks against catalog views or the target table, so a rerun
' leaves rows, columns, tables and keys that are already present untouched. The functions share no
' fields and depend on each other only through the database. Parte5 seeds a Pessoa, an
' AdministradoraFidelidade, a receipt type and a ProgramaFidelidadeAdministradora row. Parte8
' creates the product link table, and Parte9 fills it from the program seeded in Parte5, so the
' caller must run them in that order. Parte6, Parte7 and Parte10 add Usuario columns, sync tables,
' a Parametro flag and report entries.
Partial Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5SQL() As String

        ' AppendLine ends each fragment with a line break, which keeps the keywords of consecutive
        ' fragments from running together in the final script.
        Dim stbComando As New System.Text.StringBuilder

        ' Exactly one of the next two IF statements sets @CdPessoa, depending on whether the
        ' Cd_CgcCpf value is already stored. The value is then reused by the inserts into Pessoa,
        ' AdministradoraFidelidade, TipoRecebimento and ProgramaFidelidadeAdministradora, and by
        ' their guards.
        stbComando.AppendLine("Declare @CdPessoa As int")
        stbComando.AppendLine("")
        ' For a new document, the code is one above the current highest Cd_Pessoa, so a highest
        ' code of 500 gives 501. A T-SQL IF without BEGIN/END governs only the single statement
        ' after it, which is why each dependent statement repeats its own condition.
        stbComando.AppendLine("If Not Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        stbComando.AppendLine("Set @CdPessoa = (Select Max(Cd_Pessoa) + 1  From Pessoa)   ")
        stbComando.AppendLine("")
        ' For an existing document, its own Cd_Pessoa is reused, so a rerun attaches the later
        ' rows to the same person instead of allocating a new code. This lookup expects a single
        ' Pessoa row with this Cd_CgcCpf, since a scalar subquery that returns several rows raises
        ' an error.
        stbComando.AppendLine("If Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        stbComando.AppendLine("Set @CdPessoa = (Select Cd_Pessoa  From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        stbComando.AppendLine("")
        ' This repeats the first test, so the insert happens only on the run where @CdPessoa was
        ' just computed as Max + 1. The VALUES list below is positional and must stay aligned with
        ' the 35 columns named here.
        stbComando.AppendLine("If Not Exists(Select * From Pessoa Where Cd_CgcCpf = '34.057.171/0001-79')")
        stbComando.AppendLine("INSERT INTO Pessoa")
        stbComando.AppendLine("           (Cd_Pessoa")
        stbComando.AppendLine("           ,Cd_CgcCpf")
        stbComando.AppendLine("           ,Cd_EpCob")
        stbComando.AppendLine("           ,Cd_Ep")
        stbComando.AppendLine("           ,Cd_IEstRg")
        stbComando.AppendLine("           ,Cd_Telefone")
        stbComando.AppendLine("           ,No_TipoPessoa")
        stbComando.AppendLine("           ,Dt_FundNasc")
        stbComando.AppendLine("           ,Nm_Pessoa")
        stbComando.AppendLine("           ,Nm_Fantasia")
        stbComando.AppendLine("           ,Nm_Filiacao")
        stbComando.AppendLine("           ,Fl_IssRetido")
        stbComando.AppendLine("           ,No_Imovel")
        stbComando.AppendLine("           ,Ds_ComplementoCob")
        stbComando.AppendLine("           ,No_ImovelCob")
        stbComando.AppendLine("           ,Cd_Bairro")
        stbComando.AppendLine("           ,Cd_BairroCob")
        stbComando.AppendLine("           ,Cd_CidadeCob")
        stbComando.AppendLine("           ,Cd_UfCob")
        stbComando.AppendLine("           ,Cd_UF")
        stbComando.AppendLine("           ,Cd_Cidade")
        stbComando.AppendLine("           ,Dt_Inclusao")
        stbComando.AppendLine("           ,Cd_IMunicipal")
        stbComando.AppendLine("           ,Ds_Complemento")
        stbComando.AppendLine("           ,No_ChecksumPAF")
        stbComando.AppendLine("           ,Ic_Sincronizado")
        stbComando.AppendLine("           ,No_Atualizacao")
        stbComando.AppendLine("           ,No_BDFezAtualizacao")
        stbComando.AppendLine("           ,Cd_TipoLogradouro")
        stbComando.AppendLine("           ,Cd_TipoLogradouroCob")
        stbComando.AppendLine("           ,Nm_Logradouro")
        stbComando.AppendLine("           ,Nm_LogradouroCob")
        stbComando.AppendLine("           ,Ds_PontoDeReferencia")
        stbComando.AppendLine("           ,Nm_EMail")
        stbComando.AppendLine("           ,Im_Pessoa)")
        stbComando.AppendLine("     VALUES")
        stbComando.AppendLine("           (@CdPessoa")
        stbComando.AppendLine("           ,'34.057.171/0001-79'")
        stbComando.AppendLine("           ,'74690-540'")
        stbComando.AppendLine("           ,'74690-540'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,'(00) 0000-0000/ (00) 0000-0001/(   )     -    -'")
        stbComando.AppendLine("           ,2")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,'POSTOAKI DESENVOLVIMENTO TECNOLOGICO LTDA'")
        stbComando.AppendLine("           ,'POSTO AKI'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,122")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,122")
        stbComando.AppendLine("           ,2281")
        stbComando.AppendLine("           ,2281")
        stbComando.AppendLine("           ,2174")
        stbComando.AppendLine("           ,10")
        stbComando.AppendLine("           ,10")
        stbComando.AppendLine("           ,2174")
        stbComando.AppendLine("           ,'28/06/2019'")
        stbComando.AppendLine("           ,5208707")
        stbComando.AppendLine("           ,'QUADRA28 LOTE 21'")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,81")
        stbComando.AppendLine("           ,81")
        stbComando.AppendLine("           ,'R29'")
        stbComando.AppendLine("           ,'R29'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,'contato@fidelidade.example'")
        stbComando.AppendLine("           ,NULL)")
        stbComando.AppendLine("")
        ' The administrator row uses the person code as its own key (Cd_AdministradoraFidelidade =
        ' @CdPessoa), so both records share one identifier. It comes after the Pessoa insert so
        ' that this code refers to an existing person.
        stbComando.AppendLine("If Not Exists(Select * From AdministradoraFidelidade Where  Cd_AdministradoraFidelidade = @CdPessoa)")
        stbComando.AppendLine("INSERT INTO AdministradoraFidelidade")
        stbComando.AppendLine("           (Cd_AdministradoraFidelidade")
        stbComando.AppendLine("           ,Ic_Sincronizado")
        stbComando.AppendLine("           ,No_Atualizacao")
        stbComando.AppendLine("           ,No_BDFezAtualizacao)")
        stbComando.AppendLine("VALUES")
        stbComando.AppendLine("           (@CdPessoa")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,1)")
        stbComando.AppendLine("")
        ' Mode 11 is checked by its fixed code, not by @CdPessoa, because it does not depend on
        ' the person. TipoRecebimento 193 below refers to it through
        ' Cd_ModoAutorizacaoRecebimento.
        stbComando.AppendLine("If Not Exists(Select * From ModoAutorizacaoRecebimento Where  Cd_ModoAutorizacaoRecebimento = 11)")
        stbComando.AppendLine("INSERT INTO ModoAutorizacaoRecebimento")
        stbComando.AppendLine("           (Cd_ModoAutorizacaoRecebimento")
        stbComando.AppendLine("           ,Ds_ModoAutorizacaoRecebimento")
        stbComando.AppendLine("           ,Ds_CaminhoRequisicao")
        stbComando.AppendLine("           ,Ds_CaminhoResposta")
        stbComando.AppendLine("           ,Ic_Sincronizado)")
        stbComando.AppendLine("     VALUES")
        stbComando.AppendLine("           (11")
        stbComando.AppendLine("           ,'POSTOAKI'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,0)")
        stbComando.AppendLine("")
        ' Receipt type 193 ties the other seeded records together: its Cd_AdministradoraFidelidade
        ' is @CdPessoa and its Cd_ModoAutorizacaoRecebimento is 11, so it is inserted after both.
        ' Its 50 values are positional against this column list, and any added column needs a
        ' value at the matching position.
        stbComando.AppendLine("If Not Exists(Select * From TipoRecebimento Where  Cd_TipoRecebimento = 193)")
        stbComando.AppendLine("INSERT INTO TipoRecebimento")
        stbComando.AppendLine("           (Cd_TipoRecebimento")
        stbComando.AppendLine("           ,Nm_TipoRecebimento")
        stbComando.AppendLine("           ,Fl_DigCmc7")
        stbComando.AppendLine("           ,Fl_DigBanco")
        stbComando.AppendLine("           ,Fl_DigAgencia")
        stbComando.AppendLine("           ,Fl_DigConta")
        stbComando.AppendLine("           ,Fl_DigNumero")
        stbComando.AppendLine("           ,Fl_DigOperacao")
        stbComando.AppendLine("           ,Fl_AceitarValorNegativo")
        stbComando.AppendLine("           ,Fl_AceitarValorPositivo")
        stbComando.AppendLine("           ,Fl_AceitarDataFutura")
        stbComando.AppendLine("           ,Fl_AceitarDataAtual")
        stbComando.AppendLine("           ,Fl_AceitarDataPassada")
        stbComando.AppendLine("           ,Fl_AceitarDuplicidade")
        stbComando.AppendLine("           ,Fl_AvisarParaAnotaNumero")
        stbComando.AppendLine("           ,Fl_DisCobranca")
        stbComando.AppendLine("           ,Fl_DisParaSuprimento")
        stbComando.AppendLine("           ,Fl_eCheque")
        stbComando.AppendLine("           ,Fl_SomarNoFaturamento")
        stbComando.AppendLine("           ,Nm_Mensagem")
        stbComando.AppendLine("           ,No_TipoPagamento")
        stbComando.AppendLine("           ,No_TipoVencimento")
        stbComando.AppendLine("           ,Fl_PermitirTrocoNaVenda")
        stbComando.AppendLine("           ,Ic_ExigirRecebimentoMesmoValorCompra")
        stbComando.AppendLine("           ,Vl_AdmitidoDiferencaValorCompraERecebimento")
        stbComando.AppendLine("           ,Fl_eCartaFrete")
        stbComando.AppendLine("           ,Fl_eValeTrocoCartaFrete")
        stbComando.AppendLine("           ,Fl_eChequeTroco")
        stbComando.AppendLine("           ,Fl_PermitidoTroco")
        stbComando.AppendLine("           ,No_SequenciaColunaRelatorioRecebimentos")
        stbComando.AppendLine("           ,Fl_eTransferenciaBanco")
        stbComando.AppendLine("           ,Fl_eChequeTrocoRetornado")
        stbComando.AppendLine("           ,Ds_CadastroECF")
        stbComando.AppendLine("           ,Cd_BandeiraCartao")
        stbComando.AppendLine("           ,Cd_GrupoTipoRecebimento")
        stbComando.AppendLine("           ,Ic_EHaverEmitido")
        stbComando.AppendLine("           ,Ic_EHaverRecebido")
        stbComando.AppendLine("           ,Ic_eGeradoDeTefOuTecban")
        stbComando.AppendLine("           ,No_ChecksumPAF")
        stbComando.AppendLine("           ,Ic_Sincronizado")
        stbComando.AppendLine("           ,No_Atualizacao")
        stbComando.AppendLine("           ,Ic_PermitirSomenteUmCombustivelPorCupom")
        stbComando.AppendLine("           ,No_BDFezAtualizacao")
        stbComando.AppendLine("           ,Ic_EResgateFidelidade")
        stbComando.AppendLine("           ,Cd_AdministradoraFidelidade")
        stbComando.AppendLine("           ,No_FormaPagamentoNfe")
        stbComando.AppendLine("           ,No_TipoIntegracaoRecebimento")
        stbComando.AppendLine("           ,Cd_ModoAutorizacaoRecebimento")
        stbComando.AppendLine("           ,Ic_AceitoPOS")
        stbComando.AppendLine("           ,Cd_PessoaUsuaria)")
        stbComando.AppendLine("     VALUES")
        stbComando.AppendLine("           (193")
        stbComando.AppendLine("           ,'POSTOAKI'")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,4")
        stbComando.AppendLine("           ,2")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,4")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,'FIDELIDADE'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,7")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        ' This value sits at the position of Cd_AdministradoraFidelidade and links the receipt
        ' type to the administrator inserted above.
        stbComando.AppendLine("           ,@CdPessoa")
        stbComando.AppendLine("           ,99")
        stbComando.AppendLine("           ,2")
        ' This value sits at the position of Cd_ModoAutorizacaoRecebimento and points at mode 11,
        ' seeded earlier in this batch.
        stbComando.AppendLine("           ,11")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,1)")
        stbComando.AppendLine("")
        ' The guard keys on the administrator, not on a program name, so this step creates no
        ' further program for an administrator that already has one, however often the script
        ' runs.
        stbComando.AppendLine("If Not Exists(Select * From ProgramaFidelidadeAdministradora Where Cd_AdministradoraFidelidade = @CdPessoa)")
        stbComando.AppendLine("INSERT INTO ProgramaFidelidadeAdministradora")
        stbComando.AppendLine("           (Cd_PessoaUsuaria")
        stbComando.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        stbComando.AppendLine("           ,Cd_AdministradoraFidelidade")
        stbComando.AppendLine("           ,Nm_ProgramaFidelidadeAdministradora")
        stbComando.AppendLine("           ,Cd_ConPag")
        stbComando.AppendLine("           ,No_ProtocoloAutorizacao")
        stbComando.AppendLine("           ,Ds_IP")
        stbComando.AppendLine("           ,No_Porta")
        stbComando.AppendLine("           ,Ic_Sincronizado")
        stbComando.AppendLine("           ,No_Atualizacao")
        stbComando.AppendLine("           ,No_BDFezAtualizacao")
        stbComando.AppendLine("           ,Ds_SenhaEmpresaUsuariaCripto")
        stbComando.AppendLine("           ,Cd_TipoRecebimento")
        stbComando.AppendLine("           ,Ds_Url")
        stbComando.AppendLine("           ,Ds_ChaveLoja")
        stbComando.AppendLine("           ,Ic_UtilizaAcumulo")
        stbComando.AppendLine("           ,Ic_UtilizaResgateComoRecebimento")
        stbComando.AppendLine("           ,Tx_CustoAcumuloFidelidadeAdministradora")
        stbComando.AppendLine("           ,Tx_CustoResgateFidelidadeAdministradora")
        stbComando.AppendLine("           ,Qt_AcumuloPermitidoPorDia")
        stbComando.AppendLine("           ,Qt_AcumuloPermitidoPorMes")
        stbComando.AppendLine("           ,Qt_MaximaDeItemPermitido)")
        stbComando.AppendLine("VALUES")
        ' Cd_PessoaUsuaria is fixed at 1. Parte9 later picks products by the Cd_PessoaUsuaria of
        ' this program, so only that user's products get linked.
        stbComando.AppendLine("           (1")
        ' The program code is the highest existing code plus one, computed inline. IsNULL turns
        ' the NULL that Max returns on an empty table into 0, so the first program gets 1, and a
        ' table whose highest code is 4 gives 5.
        stbComando.AppendLine("           ,(Select IsNULL(Max(Cd_ProgramaFidelidadeAdministradora),0) + 1  From ProgramaFidelidadeAdministradora)")
        stbComando.AppendLine("           ,@CdPessoa")
        stbComando.AppendLine("           ,'POSTOAKI'")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,3")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,1")
        stbComando.AppendLine("           ,NULL")
        ' Cd_TipoRecebimento 193 points back at the receipt type inserted above, which is why this
        ' insert comes last.
        stbComando.AppendLine("           ,193")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,NULL")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,0")
        stbComando.AppendLine("           ,2")
        stbComando.AppendLine("           ,20")
        stbComando.AppendLine("           ,2)")
        stbComando.AppendLine("")


        ' Only line breaks separate the statements in the returned text. T-SQL needs no
        ' terminators between them, but the caller must send the text as one batch so @CdPessoa
        ' stays in scope.
        Return stbComando.ToString

    End Function

    ''' <summary>
    ''' Adds four nullable varchar(1) columns to Usuario, each behind its own
    ''' INFORMATION_SCHEMA.COLUMNS check, so a rerun skips any column already present. Existing
    ''' Usuario rows get NULL in the new columns, so code that reads them has to accept NULL
    ''' alongside stored values.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6SQL() As String

        Dim stbComando As New System.Text.StringBuilder

        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_IncluirFechamentoCartao')")
        stbComando.AppendLine("ALTER TABLE Usuario")
        stbComando.AppendLine("ADD Ic_IncluirFechamentoCartao varchar(1)  NULL")
        stbComando.AppendLine("")
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_AlterarFechamentoCartao')")
        stbComando.AppendLine("ALTER TABLE Usuario")
        stbComando.AppendLine("ADD Ic_AlterarFechamentoCartao varchar(1)  NULL")
        stbComando.AppendLine("")
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ConsultarFechamentoCartao')")
        stbComando.AppendLine("ALTER TABLE Usuario")
        stbComando.AppendLine("ADD Ic_ConsultarFechamentoCartao varchar(1)  NULL")
        stbComando.AppendLine("")
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ExcluirFechamentoCartao')")
        stbComando.AppendLine("ALTER TABLE Usuario")
        stbComando.AppendLine("ADD Ic_ExcluirFechamentoCartao varchar(1)  NULL")
        stbComando.AppendLine("")

        Return stbComando.ToString

    End Function

    ''' <summary>
    ''' Creates LogSincronizacaoAdministradoraFidelidade and SincronizacaoAdministradoraFidelidade
    ''' with their primary keys, then adds a Parametro column and a SequenciadorGeral entry. Each
    ''' step is skipped when its target already exists.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7SQL() As String

        Dim stbComando As New System.Text.StringBuilder

        ' A table counts as existing when INFORMATION_SCHEMA.COLUMNS lists any column under its
        ' name. This test ignores the schema, while the key check below is limited to dbo.
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='LogSincronizacaoAdministradoraFidelidade')")
        stbComando.AppendLine("CREATE TABLE LogSincronizacaoAdministradoraFidelidade ( ")
        stbComando.AppendLine("    Id_SincronizacaoAdministradoraFidelidade bigint  NOT NULL ,")
        stbComando.AppendLine("    Nm_Tabela            varchar(100)  NULL ,")
        stbComando.AppendLine("    Hr_Sincronizacao     datetime  NULL ,")
        stbComando.AppendLine("    Ds_Chave             varchar(50)  NULL)")
        stbComando.AppendLine("")
        ' The primary key is a separate guarded step, so it is also created when the table existed
        ' before without one.
        stbComando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'LogSincronizacaoAdministradoraFidelidade'")
        stbComando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        stbComando.AppendLine("BEGIN")
        stbComando.AppendLine("    ALTER TABLE LogSincronizacaoAdministradoraFidelidade")
        stbComando.AppendLine("    ADD  PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade ASC)")
        stbComando.AppendLine("End")
        stbComando.AppendLine("")

        ' This table uses integer for the id and NOT NULL for Nm_Tabela, whereas the log table
        ' above uses bigint and a nullable Nm_Tabela. Code that moves rows between the two must
        ' keep ids within the integer range and supply Nm_Tabela.
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='SincronizacaoAdministradoraFidelidade')")
        stbComando.AppendLine("CREATE TABLE SincronizacaoAdministradoraFidelidade( ")
        stbComando.AppendLine("    Id_SincronizacaoAdministradoraFidelidade integer  NOT NULL ,")
        stbComando.AppendLine("    Nm_Tabela            varchar(100)  NOT NULL ,")
        stbComando.AppendLine("    Hr_Sincronizacao     datetime  NULL ,")
        stbComando.AppendLine("    Ds_Chave             varchar(50)  NULL )")
        stbComando.AppendLine("")
        stbComando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'SincronizacaoAdministradoraFidelidade'")
        stbComando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        stbComando.AppendLine("BEGIN")
        stbComando.AppendLine("   ALTER TABLE SincronizacaoAdministradoraFidelidade")
        stbComando.AppendLine("    ADD  PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade ASC)")
        stbComando.AppendLine("End")
        stbComando.AppendLine("")

        ' The bit column is nullable, so existing Parametro rows hold NULL until set, a state
        ' distinct from 0 and 1.
        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='Parametro' And COLUMN_NAME = 'Ic_UtilizaSincronizacaoAdministradoraFidelidade')")
        stbComando.AppendLine("ALTER TABLE Parametro")
        stbComando.AppendLine("ADD Ic_UtilizaSincronizacaoAdministradoraFidelidade bit NULL")
        stbComando.AppendLine("")

        ' Registers the name used by the id columns of both tables above, with No_Sequencial
        ' starting at 1. An existing entry is left as it is, so a rerun does not reset the
        ' counter.
        stbComando.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo ='Id_SincronizacaoAdministradoraFidelidade')")
        stbComando.AppendLine("INSERT INTO SequenciadorGeral (Nm_Atributo,No_Sequencial) VALUES ('Id_SincronizacaoAdministradoraFidelidade', 1)")
        stbComando.AppendLine("")

        Return stbComando.ToString

    End Function

    ''' <summary>
    ''' Creates ProdutoProgramaFidelidadeAdministradora with a three-column primary key, two indexes
    ''' and two foreign keys. It must run after ProgramaFidelidadeAdministradora exists, since one
    ''' foreign key references that table, and before Parte9, which fills the new table.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8SQL() As String

        Dim stbComando As New System.Text.StringBuilder

        stbComando.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='ProdutoProgramaFidelidadeAdministradora')")
        stbComando.AppendLine("CREATE TABLE ProdutoProgramaFidelidadeAdministradora( ")
        stbComando.AppendLine("    Cd_PessoaUsuaria     int  NOT NULL ,")
        stbComando.AppendLine("    Cd_Produto           int  NOT NULL ,")
        stbComando.AppendLine("    Cd_ProgramaFidelidadeAdministradora int  NOT NULL ,")
        stbComando.AppendLine("    Ds_ModalidadeProduto varchar(50)  NOT NULL )")
        stbComando.AppendLine("")
        stbComando.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        stbComando.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ProdutoProgramaFidelidadeAdministradora'")
        stbComando.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        stbComando.AppendLine("BEGIN")
        stbComando.AppendLine("    ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        ' With this key, a product appears at most once per program for a given Cd_PessoaUsuaria,
        ' but it can still be linked to several programs.
        stbComando.AppendLine("    ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Cd_ProgramaFidelidadeAdministradora ASC)")
        stbComando.AppendLine("End")
        stbComando.AppendLine("")
        ' sys.indexes is searched by name across all tables, so creation is skipped if any table
        ' already has an index with this name.
        stbComando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1ProdutoProgramaFidelidadeAdministradora')")
        stbComando.AppendLine("CREATE INDEX XIF1ProdutoProgramaFidelidadeAdministradora ON ProdutoProgramaFidelidadeAdministradora( ")
        stbComando.AppendLine("    Cd_PessoaUsuaria      ASC,")
        stbComando.AppendLine("    Cd_Produto            ASC)")
        stbComando.AppendLine("")
        stbComando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2ProdutoProgramaFidelidadeAdministradora')")
        stbComando.AppendLine("CREATE INDEX XIF2ProdutoProgramaFidelidadeAdministradora ON ProdutoProgramaFidelidadeAdministradora( ")
        stbComando.AppendLine("    Cd_PessoaUsuaria      ASC,")
        stbComando.AppendLine("    Cd_ProgramaFidelidadeAdministradora  ASC)")
        stbComando.AppendLine("")
        ' Each foreign key lists its columns in the order of the referenced key:
        ' (Cd_PessoaUsuaria, Cd_Produto) on Produto and (Cd_PessoaUsuaria,
        ' Cd_ProgramaFidelidadeAdministradora) on the program table. SQL Server requires the
        ' referenced columns to form a primary key or unique constraint.
        stbComando.AppendLine("ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        stbComando.AppendLine("    ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto) REFERENCES Produto(Cd_PessoaUsuaria,Cd_Produto)")
        stbComando.AppendLine("")
        stbComando.AppendLine("ALTER TABLE ProdutoProgramaFidelidadeAdministradora")
        stbComando.AppendLine("    ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora) REFERENCES ProgramaFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora)")
        stbComando.AppendLine("")


        Return stbComando.ToString

    End Function

    ''' <summary>
    ''' Fills ProdutoProgramaFidelidadeAdministradora with each Produto row that has a nonzero
    ''' Fl_VendBomba and belongs to the Cd_PessoaUsuaria owning the named program. Each row is
    ''' tagged with a label derived from its product code. This relies on Parte5 having inserted the
    ''' program and Parte8 having created the table.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9SQL() As String

        Dim stbComando As New System.Text.StringBuilder

        ' No column list is given, so the four selected values land by position in the column
        ' order created in Parte8: Cd_PessoaUsuaria, Cd_Produto,
        ' Cd_ProgramaFidelidadeAdministradora, Ds_ModalidadeProduto.
        stbComando.AppendLine("INSERT INTO  ProdutoProgramaFidelidadeAdministradora")
        stbComando.AppendLine("SELECT Cd_PessoaUsuaria,")
        stbComando.AppendLine("       Cd_Produto,")
        ' The program code comes from a scalar subquery by name, which must match exactly one
        ' program row. More than one match raises an error, and none yields NULL, which the NOT
        ' NULL column rejects.
        stbComando.AppendLine("       (Select Cd_ProgramaFidelidadeAdministradora From ProgramaFidelidadeAdministradora Where Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI') As Cd_ProgramaFidelidadeAdministradora,")
        ' Maps product codes to fixed labels: code 3 becomes 'GASOLINA', code 5 becomes 'ETANOL',
        ' and any code outside 1 to 5, such as 7, falls to 'OUTRO'. The labels are stored exactly
        ' as written, in a varchar(50) column.
        stbComando.AppendLine("       (Case Cd_Produto")
        stbComando.AppendLine("             When 1 Then 'DIESEL'")
        stbComando.AppendLine("             When 2 Then 'DIESE_S10_ADITIVADO'")
        stbComando.AppendLine("             When 3 Then 'GASOLINA'")
        stbComando.AppendLine("             When 4 Then 'GASOLINA_ADITIVADA'")
        stbComando.AppendLine("             When 5 Then 'ETANOL'")
        stbComando.AppendLine("             Else 'OUTRO'")
        stbComando.AppendLine("       End) As Ds_ModalidadeProduto")
        stbComando.AppendLine("FROM   Produto")
        ' A NULL Fl_VendBomba also fails this comparison, so such products are left out as well.
        stbComando.AppendLine("WHERE  Fl_VendBomba <> 0")
        ' Rows are limited to the Cd_PessoaUsuaria values that own the named program; with the
        ' program seeded in Parte5, that is Cd_PessoaUsuaria 1.
        stbComando.AppendLine("  AND  Cd_PessoaUsuaria IN (Select Cd_PessoaUsuaria From ProgramaFidelidadeAdministradora Where Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI')")
        stbComando.AppendLine("")

        Return stbComando.ToString

    End Function


    ''' <summary>
    ''' Points report 233 at value 64 and renames its display entry. It then adds report 314, and
    ''' its display entry under 'Recebimento', for each EmpresaUsuaria that lacks them.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10SQL() As String

        Dim stbComando As New System.Text.StringBuilder

        ' These UPDATEs always write the same values, so running them again changes nothing
        ' further.
        stbComando.AppendLine("UPDATE Relatorio")
        stbComando.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 64")
        stbComando.AppendLine("WHERE Cd_Relatorio = 233")
        stbComando.AppendLine("")
        stbComando.AppendLine("UPDATE LocalRelatorioMostrado")
        stbComando.AppendLine("SET   Ds_Relatorio = 'Recebiveis Cartões -  Analítico'")
        stbComando.AppendLine("WHERE Cd_Relatorio = 233")
        ' This dashed line is a T-SQL line comment that the server ignores; it only separates
        ' sections of the script text.
        stbComando.AppendLine("----------------------------------------------------------")
        ' The outer test skips the whole insert as soon as any Relatorio row has code 314, for any
        ' company. When the test passes, the LEFT JOIN below adds the row for each company that
        ' has none.
        stbComando.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 314)")
        stbComando.AppendLine("INSERT INTO Relatorio")
        stbComando.AppendLine("           (Cd_PessoaUsuaria")
        stbComando.AppendLine("           ,Cd_Relatorio")
        stbComando.AppendLine("           ,Cd_FiltroRelatorio")
        stbComando.AppendLine("           ,Nm_ArquivoRelatorio")
        stbComando.AppendLine("           ,Ds_Agrupamento")
        stbComando.AppendLine("           ,Ds_Aplicacao")
        stbComando.AppendLine("           ,Ic_Ativo")
        stbComando.AppendLine("           ,Ic_Sincronizado")
        stbComando.AppendLine("           ,No_Atualizacao")
        stbComando.AppendLine("           ,No_BDFezAtualizacao")
        stbComando.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        stbComando.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        stbComando.AppendLine("           ,Ic_ExigirSincronizacao")
        stbComando.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        stbComando.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        stbComando.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        ' Produces one Relatorio row per qualifying EmpresaUsuaria, taking the company code from
        ' the join and every other value from literals in the column order above. For example,
        ' three companies without report 314 yield three rows. The value 64 matches what report
        ' 233 was just set to, and 'DtInicial,DtFinal' fills Ds_CamposFiltrosObrigatorio.
        stbComando.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        stbComando.AppendLine("           314,1,'MovimentoDiarioRecebivelCartao02.rpt','Bandeira','-',1,0,NULL,0,64,0,0,NULL,'DtInicial,DtFinal',NULL")
        stbComando.AppendLine("FROM       EmpresaUsuaria")
        ' The code test sits in the ON clause so that companies without report 314 still come
        ' through with NULLs, and the WHERE below keeps only those rows. Moving the code test into
        ' WHERE would make it behave like an inner join, and nothing would be inserted.
        stbComando.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        stbComando.AppendLine("                    And Cd_Relatorio = 314")
        stbComando.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        stbComando.AppendLine("")
        ' The same pattern as for Relatorio, but it also matches on Ds_LocalRelatorio, so an entry
        ' for report 314 under another location does not block this one.
        stbComando.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 314 And Ds_LocalRelatorio ='Recebimento')")
        stbComando.AppendLine("INSERT INTO LocalRelatorioMostrado")
        stbComando.AppendLine("           (Cd_PessoaUsuaria")
        stbComando.AppendLine("           ,Cd_Relatorio")
        stbComando.AppendLine("           ,Ds_LocalRelatorio")
        stbComando.AppendLine("           ,Ds_Relatorio")
        stbComando.AppendLine("           ,Ic_UtilizadoSistema01")
        stbComando.AppendLine("           ,Ic_UtilizadoSistema05)")
        ' Each new entry shows report 314 under 'Recebimento', with both Ic_UtilizadoSistema flags
        ' set to 1.
        stbComando.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        stbComando.AppendLine("           314,'Recebimento','Recebiveis Cartões - Sintético',1,1")
        stbComando.AppendLine("FROM       EmpresaUsuaria")
        stbComando.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        stbComando.AppendLine("                    And Cd_Relatorio = 314")
        stbComando.AppendLine("                    And Ds_LocalRelatorio = 'Recebimento'")
        stbComando.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        stbComando.AppendLine("")

        Return stbComando.ToString

    End Function

End Class
