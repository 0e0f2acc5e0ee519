' Produces the T-SQL scripts that move the database schema through versions 1593 to 1599. Each
' shared function builds one script line by line in a StringBuilder and returns it as a single
' string for a caller to execute. The functions keep no state and open no connection, so the SQL
' text alone decides what changes. Versions are split into numbered parts, and in 1596 and 1599
' the second part acts on a column that the first part reads or creates, so within a version the
' parts must run in ascending order. Most additions sit behind existence checks so that a rerun is
' harmless, but the 1593 table creation and several updates have no guard.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns one script that creates six tables with their primary keys and indexes, and then
    ''' every foreign key among them and toward existing tables. Nothing here is guarded, so the
    ''' script expects none of the six tables to exist yet; against a database that already has
    ''' them, the first CREATE TABLE raises an error. The referenced tables CTe, EmpresaUsuaria,
    ''' Cidade, UF and Pessoa must already exist with the key columns named below.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1SQL() As String

        ' AppendLine ends every fragment with a newline, so the statements stay on separate lines
        ' and the empty AppendLine calls only add blank separators. There is no GO between
        ' statements, so the returned text is one batch.
        Dim _Retorno As New StringBuilder

        ' CteMDFe pairs an MDFe, identified by user and number, with a CTe, identified by user,
        ' type, issuer and number. The five-column primary key stops the same pairing from being
        ' stored twice.
        _Retorno.AppendLine ("CREATE TABLE CteMDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria     int  NOT NULL ,")
        _Retorno.AppendLine ("	No_MDFe              integer  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_TipoCTe           integer  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_PessoaEmitente    int  NOT NULL ,")
        _Retorno.AppendLine ("	No_CTe               integer  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE CteMDFe")
        ' Primary keys are added without a constraint name, so SQL Server generates one. Any later
        ' script that drops or alters them must look the name up instead of assuming it.
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_MDFe ASC,Cd_TipoCTe ASC,Cd_PessoaEmitente ASC,No_CTe ASC)")
        _Retorno.AppendLine ("")
        ' XIF1 covers exactly the two columns of the foreign key to MDFe added at the end, and
        ' XIF2 covers the four columns of the foreign key to CTe.
        _Retorno.AppendLine ("CREATE INDEX XIF1CteMDFe ON CteMDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria      ASC,")
        _Retorno.AppendLine ("	No_MDFe               ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF2CteMDFe ON CteMDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria      ASC,")
        _Retorno.AppendLine ("	Cd_TipoCTe            ASC,")
        _Retorno.AppendLine ("	Cd_PessoaEmitente     ASC,")
        _Retorno.AppendLine ("	No_CTe                ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE TABLE LacresMDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria     int  NOT NULL ,")
        _Retorno.AppendLine ("	No_MDFe              integer  NOT NULL ,")
        ' Ds_LacreMDFe is part of the primary key, so for one user and MDFe number a given value
        ' can be stored only once. A value longer than 20 characters is rejected on insert.
        _Retorno.AppendLine ("	Ds_LacreMDFe         varchar(20)  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE LacresMDFe")
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_MDFe ASC,Ds_LacreMDFe ASC)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF1LacresMDFe ON LacresMDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria      ASC,")
        _Retorno.AppendLine ("	No_MDFe               ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        ' MDFe is keyed by user and number, which CteMDFe and LacresMDFe both reference. Each
        ' index from XIF4 to XIF11 covers one column that receives a foreign key below.
        _Retorno.AppendLine ("CREATE TABLE MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria     int  NOT NULL ,")
        _Retorno.AppendLine ("	No_MDFe              integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoEmitente      integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoTransportador integer  NOT NULL ,")
        _Retorno.AppendLine ("	Dt_Saida             datetime  NOT NULL ,")
        _Retorno.AppendLine ("	Qt_Documento         integer  NOT NULL ,")
        ' numeric(10,2) keeps two decimals and at most eight digits before the point, so the
        ' largest weight is 99999999.99. The total value uses money instead.
        _Retorno.AppendLine ("	Qt_PesoCarga         numeric(10,2)  NOT NULL ,")
        _Retorno.AppendLine ("	Vl_TotalCarga        money  NOT NULL ,")
        _Retorno.AppendLine ("	Ds_Observacao        varchar(500)  NULL ,")
        _Retorno.AppendLine ("	Ds_Chave             varchar(44)  NOT NULL ,")
        _Retorno.AppendLine ("	Ds_LoteAbertura      varchar(30)  NULL ,")
        _Retorno.AppendLine ("	Ds_LoteFechamento    varchar(30)  NULL ,")
        _Retorno.AppendLine ("	Ds_ProtocoloAbertura varchar(30)  NULL ,")
        _Retorno.AppendLine ("	Ds_ProtocoloFechamento varchar(30)  NULL ,")
        _Retorno.AppendLine ("	Ds_ProtocoloCancelamento varchar(30)  NULL ,")
        _Retorno.AppendLine ("	Cd_VeiculoTracao     integer  NOT NULL ,")
        ' Cd_Transportador is created NOT NULL here; the 1594 script relaxes it to NULL.
        _Retorno.AppendLine ("	Cd_Motorista         int  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_Transportador     int  NOT NULL ,")
        ' The three trailer columns are nullable while Cd_VeiculoTracao is not. A NULL in a
        ' foreign key column is not checked, so an MDFe with no trailers is valid.
        _Retorno.AppendLine ("	Cd_VeiculoReboque1   integer  NULL ,")
        _Retorno.AppendLine ("	Cd_VeiculoReboque2   integer  NULL ,")
        _Retorno.AppendLine ("	Cd_VeiculoReboque3   integer  NULL ,")
        _Retorno.AppendLine ("	No_Modal             integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoEmissao       integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_StatusMDFe        integer  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_CidadeOrigem      int  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_UfFim             int  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_MDFe ASC)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF1MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_PessoaUsuaria      ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF4MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_VeiculoTracao      ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF5MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Motorista          ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF6MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Transportador      ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF7MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_VeiculoReboque1    ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF8MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_VeiculoReboque2    ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF9MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_VeiculoReboque3    ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF10MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_CidadeOrigem       ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF11MDFe ON MDFe")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_UfFim              ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        ' Motorista and Transportador are both keyed by Cd_Pessoa, and the foreign keys at the end
        ' tie each row to an existing Pessoa row. Each person can therefore appear at most once in
        ' each table.
        _Retorno.AppendLine ("CREATE TABLE Motorista")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Pessoa            int  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE Motorista")
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_Pessoa ASC)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF1Motorista ON Motorista")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Pessoa             ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE TABLE Transportador")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Pessoa            int  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoProprietario  integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_RNTRC             integer  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE Transportador")
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_Pessoa ASC)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE UNIQUE INDEX XIF1Transportador ON Transportador")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_Pessoa             ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        ' Cd_VeiculoTransportador is a plain integer with no IDENTITY, so every insert must supply
        ' the value. The 1593 Parte2 script seeds a SequenciadorGeral row under this same column
        ' name.
        _Retorno.AppendLine ("CREATE TABLE VeiculoTransportador")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_VeiculoTransportador integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_Propriedade       integer  NOT NULL ,")
        _Retorno.AppendLine ("	Ds_Placa             varchar(7)  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoVeiculo       integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoRodado        integer  NOT NULL ,")
        _Retorno.AppendLine ("	No_TipoCarroceria    integer  NOT NULL ,")
        _Retorno.AppendLine ("	Qt_TaraKg            integer  NOT NULL ,")
        _Retorno.AppendLine ("	Qt_CapacidadeKg      integer  NOT NULL ,")
        _Retorno.AppendLine ("	Qt_CapacidadeM3      integer  NOT NULL ,")
        _Retorno.AppendLine ("	Ds_Renavam           varchar(11)  NOT NULL ,")
        _Retorno.AppendLine ("	Cd_UF                int  NOT NULL ,")
        _Retorno.AppendLine ("	Ic_Sincronizado      bit  NULL ")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE VeiculoTransportador")
        _Retorno.AppendLine ("	ADD  PRIMARY KEY (Cd_VeiculoTransportador ASC)")
        _Retorno.AppendLine ("")
        ' This unique index forbids two vehicles with the same Ds_Placa text. Comparison follows
        ' the column collation, so under a case-insensitive collation, plates that differ only in
        ' letter case count as duplicates.
        _Retorno.AppendLine ("CREATE UNIQUE INDEX XAK1VeiculoTransportador ON VeiculoTransportador")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Ds_Placa              ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("CREATE INDEX XIF1VeiculoTransportador ON VeiculoTransportador")
        _Retorno.AppendLine ("( ")
        _Retorno.AppendLine ("	Cd_UF                 ASC")
        _Retorno.AppendLine (")")
        _Retorno.AppendLine ("")

        'Inicio: Foreign Keys
        _Retorno.AppendLine ("ALTER TABLE CteMDFe")
        ' The foreign keys come after every CREATE TABLE because MDFe is created after the two
        ' tables that reference it, and VeiculoTransportador is created last. Moving a constraint
        ' up would make it reference a table that does not exist yet.
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_MDFe) REFERENCES MDFe(Cd_PessoaUsuaria,No_MDFe)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE CteMDFe")
        ' CTe is not created in this script, so it must already have this four-column key for the
        ' constraint to be accepted.
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoCTe,Cd_PessoaEmitente,No_CTe) REFERENCES CTe(Cd_PessoaUsuaria,Cd_TipoCTe,Cd_PessoaEmitente,No_CTe)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE LacresMDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_MDFe) REFERENCES MDFe(Cd_PessoaUsuaria,No_MDFe)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        ' MDFe gets four separate foreign keys to VeiculoTransportador, one each for the tractor
        ' and the three trailer columns. Each receives its own system-generated name.
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_VeiculoTracao) REFERENCES VeiculoTransportador(Cd_VeiculoTransportador)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_Motorista) REFERENCES Motorista(Cd_Pessoa)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_Transportador) REFERENCES Transportador(Cd_Pessoa)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_VeiculoReboque1) REFERENCES VeiculoTransportador(Cd_VeiculoTransportador)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_VeiculoReboque2) REFERENCES VeiculoTransportador(Cd_VeiculoTransportador)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_VeiculoReboque3) REFERENCES VeiculoTransportador(Cd_VeiculoTransportador)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        ' Cidade and UF are not created here; they must already exist with Cd_Cidade and Cd_UF as
        ' their keys.
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_CidadeOrigem) REFERENCES Cidade(Cd_Cidade)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE MDFe")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_UfFim) REFERENCES UF(Cd_UF)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE Motorista")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_Pessoa) REFERENCES Pessoa(Cd_Pessoa)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE Transportador")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_Pessoa) REFERENCES Pessoa(Cd_Pessoa)")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("ALTER TABLE VeiculoTransportador")
        _Retorno.AppendLine ("	ADD  FOREIGN KEY (Cd_UF) REFERENCES UF(Cd_UF)")
        _Retorno.AppendLine ("")
        'Fim: Foreign Keys
        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that seeds one SequenciadorGeral row named after the VeiculoTransportador
    ''' key column, skipping it if that name is already present. The INSERT has no column list, so
    ''' its five values bind by position and depend on the table having exactly five columns in that
    ''' order.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2SQL() As String

        Dim _Retorno As New StringBuilder

        ' A T-SQL IF without BEGIN/END governs only the single next statement. Anything added
        ' after the INSERT would run whether or not the row exists.
        _Retorno.AppendLine ("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_VeiculoTransportador')")
        _Retorno.AppendLine ("Insert Into SequenciadorGeral Values('Cd_VeiculoTransportador',1,0,0,0)")
        _Retorno.AppendLine ("")
        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that makes MDFe.Cd_Transportador nullable and adds the Ds_XML and
    ''' Ds_MotivoRejeicao columns. The ALTER COLUMN has no guard, but its foreign key to
    ''' Transportador remains, and rows holding NULL in that column are simply not checked against
    ''' it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("Alter Table MDFe")
        _Retorno.AppendLine ("Alter Column Cd_Transportador Int NULL")
        _Retorno.AppendLine ("")
        ' Each added column sits behind its own INFORMATION_SCHEMA.COLUMNS check, so a rerun skips
        ' the ones already present. Existing rows receive NULL in the new columns.
        _Retorno.AppendLine ("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'MDFe' And COLUMN_NAME = 'Ds_XML')")
        _Retorno.AppendLine ("Alter Table MDFe")
        _Retorno.AppendLine ("Add Ds_XML varbinary(max) NULL")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'MDFe' And COLUMN_NAME = 'Ds_MotivoRejeicao')")
        _Retorno.AppendLine ("Alter Table MDFe")
        _Retorno.AppendLine ("Add Ds_MotivoRejeicao Varchar(500) NULL")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that inserts authorization mode 10 first and then receipt type 194, whose
    ''' Cd_ModoAutorizacaoRecebimento value refers to that mode. Keeping this order means the mode
    ''' row is there before the type row points at it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("If Not Exists (Select * From ModoAutorizacaoRecebimento Where  Cd_ModoAutorizacaoRecebimento  = 10) ")
        _Retorno.AppendLine ("INSERT INTO ModoAutorizacaoRecebimento")
        _Retorno.AppendLine ("           (Cd_ModoAutorizacaoRecebimento")
        _Retorno.AppendLine ("           ,Ds_ModoAutorizacaoRecebimento")
        _Retorno.AppendLine ("           ,Ds_CaminhoRequisicao")
        _Retorno.AppendLine ("           ,Ds_CaminhoResposta")
        _Retorno.AppendLine ("           ,Ic_Sincronizado)")
        _Retorno.AppendLine ("VALUES")
        _Retorno.AppendLine ("           (10")
        _Retorno.AppendLine ("           ,'SITEF CARTEIRA DIGITAL'")
        ' Neither VB string literals nor T-SQL treat the backslash as an escape character, so
        ' these paths are stored exactly as written.
        _Retorno.AppendLine ("           ,'C:\CLIENT\REQ'")
        _Retorno.AppendLine ("           ,'C:\CLIENT\RESP'")
        _Retorno.AppendLine ("           ,0)")
        _Retorno.AppendLine ("")
        ' The guard checks only the key 194. If a row with that key already exists with different
        ' values, it is left untouched.
        _Retorno.AppendLine ("If Not Exists (Select * From TipoRecebimento Where  Cd_TipoRecebimento = 194) ")
        _Retorno.AppendLine ("INSERT INTO TipoRecebimento")
        _Retorno.AppendLine ("           (Cd_TipoRecebimento")
        _Retorno.AppendLine ("           ,Nm_TipoRecebimento")
        _Retorno.AppendLine ("           ,Fl_DigCmc7")
        _Retorno.AppendLine ("           ,Fl_DigBanco")
        _Retorno.AppendLine ("           ,Fl_DigAgencia")
        _Retorno.AppendLine ("           ,Fl_DigConta")
        _Retorno.AppendLine ("           ,Fl_DigNumero")
        _Retorno.AppendLine ("           ,Fl_DigOperacao")
        _Retorno.AppendLine ("           ,Fl_AceitarValorNegativo")
        _Retorno.AppendLine ("           ,Fl_AceitarValorPositivo")
        _Retorno.AppendLine ("           ,Fl_AceitarDataFutura")
        _Retorno.AppendLine ("           ,Fl_AceitarDataAtual")
        _Retorno.AppendLine ("           ,Fl_AceitarDataPassada")
        _Retorno.AppendLine ("           ,Fl_AceitarDuplicidade")
        _Retorno.AppendLine ("           ,Fl_AvisarParaAnotaNumero")
        _Retorno.AppendLine ("           ,Fl_DisCobranca")
        _Retorno.AppendLine ("           ,Fl_DisParaSuprimento")
        _Retorno.AppendLine ("           ,Fl_eCheque")
        _Retorno.AppendLine ("           ,Fl_SomarNoFaturamento")
        _Retorno.AppendLine ("           ,Nm_Mensagem")
        _Retorno.AppendLine ("           ,No_TipoPagamento")
        _Retorno.AppendLine ("           ,No_TipoVencimento")
        _Retorno.AppendLine ("           ,Fl_PermitirTrocoNaVenda")
        _Retorno.AppendLine ("           ,Ic_ExigirRecebimentoMesmoValorCompra")
        _Retorno.AppendLine ("           ,Vl_AdmitidoDiferencaValorCompraERecebimento")
        _Retorno.AppendLine ("           ,Fl_eCartaFrete")
        _Retorno.AppendLine ("           ,Fl_eValeTrocoCartaFrete")
        _Retorno.AppendLine ("           ,Fl_eChequeTroco")
        _Retorno.AppendLine ("           ,Fl_PermitidoTroco")
        _Retorno.AppendLine ("           ,No_SequenciaColunaRelatorioRecebimentos")
        _Retorno.AppendLine ("           ,Fl_eTransferenciaBanco")
        _Retorno.AppendLine ("           ,Fl_eChequeTrocoRetornado")
        _Retorno.AppendLine ("           ,Ds_CadastroECF")
        _Retorno.AppendLine ("           ,Cd_BandeiraCartao")
        _Retorno.AppendLine ("           ,Cd_GrupoTipoRecebimento")
        _Retorno.AppendLine ("           ,Ic_EHaverEmitido")
        _Retorno.AppendLine ("           ,Ic_EHaverRecebido")
        _Retorno.AppendLine ("           ,Ic_eGeradoDeTefOuTecban")
        _Retorno.AppendLine ("           ,No_ChecksumPAF")
        _Retorno.AppendLine ("           ,Ic_Sincronizado")
        _Retorno.AppendLine ("           ,No_Atualizacao")
        _Retorno.AppendLine ("           ,Ic_PermitirSomenteUmCombustivelPorCupom")
        _Retorno.AppendLine ("           ,No_BDFezAtualizacao")
        _Retorno.AppendLine ("           ,Ic_EResgateFidelidade")
        _Retorno.AppendLine ("           ,Cd_AdministradoraFidelidade")
        _Retorno.AppendLine ("           ,No_FormaPagamentoNfe")
        _Retorno.AppendLine ("           ,No_TipoIntegracaoRecebimento")
        _Retorno.AppendLine ("           ,Cd_ModoAutorizacaoRecebimento")
        _Retorno.AppendLine ("           ,Ic_AceitoPOS")
        _Retorno.AppendLine ("           ,Cd_PessoaUsuaria)")
        ' Values bind to the 50 listed columns by position. For example, the 9th value 0 goes to
        ' Fl_AceitarValorNegativo, the 10th value 1 to Fl_AceitarValorPositivo, the 33rd value
        ' 'CARTEIRA' to Ds_CadastroECF, and the 48th value 10 to Cd_ModoAutorizacaoRecebimento,
        ' which matches the mode inserted above. A column added to the list needs a value at the
        ' same position.
        _Retorno.AppendLine ("VALUES(194,'SITEF CARTEIRA DIGITAL',0,0,0,0,0,0,0,1,0,1,0,1,0,0,0,0,1,NULL,4,2,1,0,0,0,0,0,0,3,0,0,'CARTEIRA',NULL,7,0,0,0,0,0,NULL,0,NULL,0,NULL,3,1,10,1,1)")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that copies No_Autorizacao into Ds_Autorizacao only for rows where the
    ''' target is NULL and the source is not. Rows that already have Ds_Autorizacao keep it, and
    ''' rows with both columns NULL stay as they are. A rerun changes nothing, but the script has no
    ''' guard, so No_Autorizacao must still exist when it runs.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("UpDate TransacaoTEF")
        _Retorno.AppendLine ("Set    Ds_Autorizacao = No_Autorizacao")
        _Retorno.AppendLine ("Where  Not No_Autorizacao Is NULL")
        _Retorno.AppendLine ("       And Ds_Autorizacao Is NULL")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that drops the column Parte1 copied from, so it must run after Parte1 or
    ''' any values not yet copied are lost. The Exists check makes a rerun after the drop do
    ''' nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'TransacaoTEF' And COLUMN_NAME ='No_Autorizacao')")
        _Retorno.AppendLine ("Alter Table TransacaoTEF")
        _Retorno.AppendLine ("Drop Column  No_Autorizacao")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that adds a nullable bit to Parametro when it is missing. Existing rows
    ''' hold NULL there, not 0.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Parametro' And COLUMN_NAME = 'Ic_UtilizaGatecash')")
        _Retorno.AppendLine ("ALTER TABLE Parametro")
        _Retorno.AppendLine ("Add Ic_UtilizaGatecash Bit NULL")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Computador' And COLUMN_NAME = 'Ds_CaminhoBaseGunnebo')")
        _Retorno.AppendLine ("Alter Table Computador")
        _Retorno.AppendLine ("Add Ds_CaminhoBaseGunnebo Varchar(100) NULL")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Computador' And COLUMN_NAME = 'Ds_IPServidorGunnebo')")
        _Retorno.AppendLine ("Alter Table Computador")
        _Retorno.AppendLine ("Add Ds_IPServidorGunnebo Varchar(15) NULL")
        _Retorno.AppendLine ("")
        _Retorno.AppendLine ("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Computador' And COLUMN_NAME = 'No_PDVGunnebo')")
        _Retorno.AppendLine ("Alter Table Computador")
        _Retorno.AppendLine ("Add No_PDVGunnebo int NULL")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that adds a nullable bit to Cliente if it is missing, leaving it NULL on
    ''' existing rows until Parte2 runs.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Cliente' And COLUMN_NAME ='Ic_GerarBoletoNoFaturamento')")
        _Retorno.AppendLine ("ALTER TABLE Cliente")
        _Retorno.AppendLine ("ADD Ic_GerarBoletoNoFaturamento bit NULL")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that sets Ic_GerarBoletoNoFaturamento to 0 on every Cliente row, with no
    ''' WHERE, so a rerun also resets any row later set to 1. It is kept apart from Parte1 because a
    ''' T-SQL batch is compiled before it runs, and a reference to a column added in that same batch
    ''' is rejected.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2SQL() As String

        Dim _Retorno As New StringBuilder

        _Retorno.AppendLine ("UPDATE Cliente")
        _Retorno.AppendLine ("SET Ic_GerarBoletoNoFaturamento = 0")
        _Retorno.AppendLine ("")

        Return _Retorno.ToString()

    End Function

End Class
