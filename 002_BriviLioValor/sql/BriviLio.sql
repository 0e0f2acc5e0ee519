-- Database schema of the tables the DAL code (002_BriviLioValor, 004_BriviLioValorControlador) reads and writes,
-- at database version 1674 (Parametro.No_VersaoBD). T-SQL for SQL Server; first rows are in DadosIniciais.sql.

CREATE TABLE Abastecimento (
    Cd_Abastecimento int NOT NULL,
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Bico int NULL,
    Cd_Caixa int NULL,
    Cd_Cmc7 varchar(30) NULL,
    Cd_Conta varchar(20) NULL,
    Cd_FuncionarioAbasteceu int NULL,
    Cd_FuncionarioFezAfericao int NULL,
    Cd_Kardex int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Cd_Veiculo varchar(8) NULL,
    De_EnderecoLogicoBico varchar(2) NULL,
    Ds_IdentificadorCartao varchar(16) NULL,
    Ds_PosicaoDosDadosDeIdentificacao varchar(4) NULL,
    Dt_Termino datetime NULL,
    Fl_TipoPedidoFeitoAutomacao int NULL,
    Ic_Afericao bit NULL,
    Ic_BaixaAutomatica bit NULL,
    Ic_Baixado int NULL,
    Ic_Marcado bit NULL,
    Ic_Acertado int NULL,
    Ic_Sincronizado bit NULL,
    Nm_IdDocumento varchar(20) NULL,
    No_AcertoAbastecimento int NULL,
    No_Bomba int NULL,
    No_ChecksumPAF int NULL,
    No_Contador int NULL,
    No_EncerranteFechamento float NULL,
    No_EncerranteInicial float NULL,
    No_Hodometro int NULL,
    No_Mangueira int NULL,
    No_SequenciaDeEncerrante int NULL,
    No_Tanque int NULL,
    No_TipoPagamento int NULL,
    No_TipoVencimento int NULL,
    Qt_Litros float NULL,
    Qt_LitrosAutomacao float NULL,
    Qt_TempoSegundos int NULL,
    Tp_OrigemRegistro int NULL,
    Tx_DescontoAbastecimento decimal(18,4) NULL,
    Vl_Preco decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    Ic_MarcadoPOS bit NULL,
    Dt_TimeOutMarcadoPOS datetime NULL,
    Cd_FuncionarioRecebeu int NULL,
    Ds_IdentificadorTerminalTEF varchar(20) NULL,
    No_Recebimento int NULL,
    Nm_ComputadorMarcou varchar(50) NULL,
    Dt_Afericao datetime NULL,
    Cd_DesbloqueioBico bigint NULL,
    Ds_IdentificadorRfidCliente varchar(16) NULL,
    Cd_ClienteFidelidade int NULL,
    Vl_UnitTabela money NULL,
    PRIMARY KEY (Cd_Abastecimento, Cd_PessoaUsuaria)
);

CREATE TABLE AcertoAbastecimento (
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Hr_AcertoAbastecimento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_AcertoAbastecimento int NOT NULL,
    Vl_AcertoAbastecimento decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_AcertoAbastecimento)
);

CREATE TABLE AcumuloFidelidadeAdministradora (
    Cd_AcumuloFidelidadeAdministradora int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NULL,
    Ds_CPFCliente varchar(11) NULL,
    Ds_IdentificacaoVenda varchar(200) NULL,
    Dt_AcumuloFidelidadeAdministradora datetime NULL,
    Dt_Fechamento datetime NULL,
    Dt_Vencimento datetime NULL,
    Ic_Fechada bit NULL,
    Ic_Sincronizado bit NULL,
    No_Andamento int NULL,
    No_BDFezAtualizacao int NULL,
    No_ContasAPagar int NULL,
    Vl_Compra decimal(18,4) NULL,
    Vl_CustoAcumuloFidelidadeAdministradora decimal(18,4) NULL,
    Nm_Usuario varchar(20) NULL,
    Ds_Json varchar(max) NULL,
    PRIMARY KEY (Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria)
);

CREATE TABLE AcumuloFidelidadeAdministradoraAbastecimento (
    Cd_Abastecimento int NOT NULL,
    Cd_AcumuloFidelidadeAdministradora int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    PRIMARY KEY (Cd_Abastecimento, Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria)
);

CREATE TABLE AcumuloFidelidadeAdministradoraCupomFiscal (
    Cd_AcumuloFidelidadeAdministradora int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Emissao datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_CupomFiscal int NOT NULL,
    No_Impressora int NOT NULL,
    PRIMARY KEY (Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria, Dt_Emissao, No_CupomFiscal, No_Impressora)
);

CREATE TABLE AcumuloFidelidadeAdministradoraNotaSaida (
    Cd_PessoaUsuaria int NOT NULL,
    No_Nota int NOT NULL,
    Cd_TipoNF tinyint NOT NULL,
    Cd_AcumuloFidelidadeAdministradora int NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Nota, Cd_TipoNF, Cd_AcumuloFidelidadeAdministradora)
);

CREATE TABLE AdiantamentoCliente (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_AdiantamentoCliente int NOT NULL,
    Dt_AdiantamentoCliente date NULL,
    Cd_Cliente int NULL,
    Vl_Adiantamento decimal(18,4) NULL,
    No_DestinoRecurso int NULL,
    Cd_Banco int NULL,
    Cd_Agencia int NULL,
    Cd_Conta int NULL,
    Cd_Haver int NULL,
    No_LanCcBancaria int NULL,
    No_LancamentoCaixaGeral int NULL,
    Ic_Sincronizado bit NULL,
    No_Recebimento int NULL,
    PRIMARY KEY (Cd_AdiantamentoCliente, Cd_PessoaUsuaria)
);

CREATE TABLE AdministradoraCartao (
    Cd_AdministradoraCartao int NOT NULL,
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Observacao varchar(30) NULL,
    Cd_AdministradoraCartaoEDI int NULL,
    No_AdquirenteNaConciliadoraCartao int NULL,
    PRIMARY KEY (Cd_AdministradoraCartao)
);

CREATE TABLE AdministradoraCartaoEDI (
    DsRaizCaminhoArquivosEDI varchar(50) NULL,
    IdAdministradoraCartao int NULL,
    NmAdministradoraCartao varchar(50) NULL,
    NoLeiauteImportacao int NULL,
    Cd_AdministradoraCartaoEDI int NULL,
    Ic_Sincronizado bit NULL,
    Nm_AdministradoraCartaoEDI varchar(50) NULL,
    DsDominioEmail varchar(255) NULL,
    DsRaizCaminhoHistoricoArquivosEDI varchar(max) NULL
);

CREATE TABLE AdministradoraFidelidade (
    Cd_AdministradoraFidelidade int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_AdministradoraFidelidade)
);

CREATE TABLE AdministradoraTerminal (
    Cd_AdministradoraTerminal int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_AdministradoraTerminal varchar(50) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_AdministradoraTerminal, Cd_PessoaUsuaria)
);

CREATE TABLE AjusteEDI (
    Cd_PessoaUsuaria int NULL,
    Id_ResumoEletronicoCartaoEDI int NULL,
    Id_AjusteEDI int NULL,
    Ds_NumeroDocumento varchar(20) NULL,
    Vl_AjusteEDI decimal(18,4) NULL,
    No_TipoAjusteEDI int NULL,
    Ds_TipoAjusteEDI varchar(100) NULL,
    Dt_SolicitacaoCancelamento datetime NULL,
    Ds_NumeroCartao varchar(20) NULL,
    No_ResumoDeVendaOriginal int NULL,
    Ds_ComprovanteVendaOriginal varchar(20) NULL,
    Dt_TransacaoOriginal datetime NULL,
    Ds_Terminal varchar(8) NULL,
    Dt_PagamentoOriginal datetime NULL,
    No_LanCcBancaria int NULL,
    Ic_Sincronizado bit NULL,
    DsComprovanteVendaOriginal varchar(20) NULL,
    DsNumeroCartao varchar(20) NULL,
    DsNumeroDocumento varchar(20) NULL,
    DsTerminal varchar(8) NULL,
    DtPagamentoOriginal datetime NULL,
    DtSolicitacaoCancelamento datetime NULL,
    DtTransacaoOriginal datetime NULL,
    IdAdministradoraCartao int NULL,
    IdAjusteEDI int NULL,
    IdArquivoEDI int NULL,
    IdResumoDeVenda bigint NULL,
    IdTipoAjusteEDI int NULL,
    NoEstabelecimento int NULL,
    NoResumoDeVendaOriginal int NULL,
    NoTipoAjusteEDI int NULL,
    VlAjusteEDI decimal(18,4) NULL
);

CREATE TABLE Almoxarifado (
    Cd_Almoxarifado int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Almoxarifado varchar(40) NULL,
    PRIMARY KEY (Cd_Almoxarifado, Cd_PessoaUsuaria)
);

CREATE TABLE AndamentoFechamentoDiario (
    Cd_PessoaUsuaria int NOT NULL,
    No_Sequencia int NOT NULL,
    Ds_Evento varchar(200) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Sequencia)
);

CREATE TABLE AnexoTarefa (
    IdAnexoTarefa int NOT NULL,
    ByArquivo varchar(max) NULL,
    HrAnexoTarefa datetime NULL,
    IdTarefa int NULL,
    NmArquivo varchar(200) NULL,
    PRIMARY KEY (IdAnexoTarefa)
);

CREATE TABLE ApuracaoCofins (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Vl_ARecolher decimal(18,4) NULL,
    Vl_BCCreditoOperacoesPropriasComercializacao decimal(18,4) NULL,
    Vl_BCCreditoOperacoesPropriasDespesa decimal(18,4) NULL,
    Vl_BcDebitoOperacoesProprias decimal(18,4) NULL,
    Vl_CreditoOperacoesPropriasComercializacao decimal(18,4) NULL,
    Vl_CreditoOperacoesPropriasDespesa decimal(18,4) NULL,
    Vl_CreditoPeriodoAnterior decimal(18,4) NULL,
    Vl_CreditoPeriodoFuturo decimal(18,4) NULL,
    Vl_CreditoUtilizadoDePeriodoAnterior decimal(18,4) NULL,
    Vl_CreditoUtilizadoDessePeriodo decimal(18,4) NULL,
    Vl_DebitoOperacoesProprias decimal(18,4) NULL,
    Vl_OperacoesMonofasicas decimal(18,4) NULL,
    Vl_OperacoesSemIncidencia decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Ano, No_Mes)
);

CREATE TABLE ApuracaoICMS (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Ano int NOT NULL,
    No_FolhaInicialRegistroEntrada int NULL,
    No_FolhaInicialRegistroSaida int NULL,
    No_Mes int NOT NULL,
    Vl_AjusteCredito2ICMS decimal(18,4) NULL,
    Vl_AjusteCreditoICMS decimal(18,4) NULL,
    Vl_AjusteDebito2ICMS decimal(18,4) NULL,
    Vl_AjusteDebitoICMS decimal(18,4) NULL,
    Vl_ARecolherICMS decimal(18,4) NULL,
    Vl_DebitoEspecialICMS decimal(18,4) NULL,
    Vl_DebitoICMS decimal(18,4) NULL,
    Vl_DeducoesICMS decimal(18,4) NULL,
    Vl_EstornoCreditoICMS decimal(18,4) NULL,
    Vl_EstornoDebitoICMS decimal(18,4) NULL,
    Vl_SaldoICMS decimal(18,4) NULL,
    Vl_SaldoICMSATransportar decimal(18,4) NULL,
    Vl_SaldoICMSMesAnterior decimal(18,4) NULL,
    Vl_TotalCreditoICMS decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Ano, No_Mes)
);

CREATE TABLE ApuracaoICMSST (
    Cd_PessoaUsuaria int NOT NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Vl_SaldoCredorSTMesAnterior money NULL,
    Vl_DevolucaoST money NULL,
    Vl_RessarcimentoST money NULL,
    Vl_OutrosCreditosST money NULL,
    Vl_AjusteCreditoST money NULL,
    Vl_RetidoST money NULL,
    Vl_OutrosDebitosST money NULL,
    Vl_AjusteDebitoST money NULL,
    Vl_SaldoDevedorAnteriorST money NULL,
    Vl_DeducoesST money NULL,
    Vl_ARecolherST money NULL,
    Vl_SaldoCreditoSTTransportar money NULL,
    Vl_DebitoRecolherST money NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Ano, No_Mes)
);

CREATE TABLE ApuracaoPIS (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Vl_ARecolher decimal(18,4) NULL,
    Vl_BCCreditoOperacoesPropriasComercializacao decimal(18,4) NULL,
    Vl_BCCreditoOperacoesPropriasDespesa decimal(18,4) NULL,
    Vl_BcDebitoOperacoesProprias decimal(18,4) NULL,
    Vl_CreditoOperacoesPropriasComercializacao decimal(18,4) NULL,
    Vl_CreditoOperacoesPropriasDespesa decimal(18,4) NULL,
    Vl_CreditoPeriodoAnterior decimal(18,4) NULL,
    Vl_CreditoPeriodoFuturo decimal(18,4) NULL,
    Vl_CreditoUtilizadoDePeriodoAnterior decimal(18,4) NULL,
    Vl_CreditoUtilizadoDessePeriodo decimal(18,4) NULL,
    Vl_DebitoOperacoesProprias decimal(18,4) NULL,
    Vl_OperacoesMonofasicas decimal(18,4) NULL,
    Vl_OperacoesSemIncidencia decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Ano, No_Mes)
);

CREATE TABLE ArquivoCNAB240 (
    Cd_Agencia int NULL,
    Cd_ArquivoCNAB240 int NOT NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_GeracaoArquivoCNAB240 datetime NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    PRIMARY KEY (Cd_ArquivoCNAB240, Cd_PessoaUsuaria)
);

CREATE TABLE ArquivoEDI (
    DsCodigoEstabelecimento varchar(20) NULL,
    DsUsoAdministradoraCartao varchar(255) NULL,
    DtEmissao datetime NULL,
    IdAdministradoraCartao int NULL,
    IdArquivoEDI bigint NULL,
    NmEmpresa varchar(30) NULL,
    NoEstabelecimento int NULL,
    NoSequenciaArquivo int NULL,
    NoTipoArquivoEDI int NULL,
    NoTipoMovimento int NULL,
    QtComprovanteVendaAcatado int NULL,
    QtComprovanteVendaRejeitado int NULL,
    QtRegistros int NULL,
    VlTotalBruto decimal(18,4) NULL,
    VlTotalDesconto int NULL,
    VlTotalGorjeta decimal(18,4) NULL,
    VlTotalLiquido decimal(18,4) NULL,
    VlTotalParceladoSemJuros decimal(18,4) NULL,
    VlTotalRejeitado decimal(18,4) NULL,
    VlTotalRotativo decimal(18,4) NULL,
    HrInicioImportacao datetime NULL,
    NmArquivo varchar(100) NULL,
    HrFinalImportacao datetime NULL
);

CREATE TABLE AtividadeEconomica (
    Cd_AtividadeEconomica varchar(15) NOT NULL,
    Ic_Sincronizado bit NULL,
    Ic_VendeCombustiveis bit NULL,
    Nm_AtividadeEconomica varchar(35) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_AtividadeEconomica)
);

CREATE TABLE AutomacaoBomba (
    Cd_AutomacaoBomba int NOT NULL,
    Cd_ModeloAutomacaoBombas int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_UltimoVerificacaoSemAbastecimento datetime NULL,
    Ic_BloquearBicoQuandoFecharCaixa bit NULL,
    Ic_ConfirmarPrecoNaAlteracao bit NULL,
    Ic_GerarAbastecimentoDasDiferencasDeEncerrante bit NULL,
    Ic_GerarErroNasDiferencasNegativasDeEncerrante bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_VerificarGabAntesFecharCaixa bit NULL,
    Nm_ComputadorAutomacao varchar(30) NULL,
    No_CompativelPreset int NULL,
    No_ContadorAutomacaoBombas int NULL,
    No_IP varchar(100) NULL,
    No_ModoEncontrarQuantidade int NULL,
    No_PortaAutomacao int NULL,
    Qt_AbastecimentosPerdidos int NULL,
    Qt_TempoVerificarAbastecimentosPerdidos int NULL,
    Ic_ExcluirCartaoFechamentoCaixa bit NULL,
    No_Porta int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_AutomacaoBomba, Cd_PessoaUsuaria)
);

CREATE TABLE Backups (
    IdBackup int NOT NULL,
    DsCaminhoBackupEspelho1 varchar(250) NULL,
    DsCaminhoBackupEspelho2 varchar(250) NULL,
    DsCaminhoBackupLocal varchar(250) NULL,
    DsCaminhoBackupNuvem varchar(250) NULL,
    IdCliente int NULL,
    IdDispositivo int NULL,
    NmBD varchar(50) NULL,
    NmEstanciaBD varchar(50) NULL,
    NoPlanoDeBackup int NULL,
    PRIMARY KEY (IdBackup)
);

CREATE TABLE Bairro (
    Cd_Bairro int NOT NULL,
    Cd_Cidade int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Bairro varchar(25) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Bairro)
);

CREATE TABLE BaixaRecebivelCartao (
    Cd_BaixaRecebivelCartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_RecebivelCartao int NULL,
    Dt_Recebimento datetime NULL,
    Ic_Atualizar bit NULL,
    Ic_Sincronizado bit NULL,
    No_TipoBaixaRecebivelCartao int NULL,
    Vl_Ajuste decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_JurosAntecipacao decimal(18,4) NULL,
    Vl_Recebido decimal(18,4) NULL,
    Id_ResumoEletronicoCartaoEDI bigint NULL,
    PRIMARY KEY (Cd_BaixaRecebivelCartao, Cd_PessoaUsuaria)
);

CREATE TABLE Banco (
    Cd_Banco int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Banco varchar(60) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Banco)
);

CREATE TABLE BandeiraCartao (
    Cd_AdministradoraCartao int NULL,
    Cd_BandeiraCartao int NOT NULL,
    Cd_ConPag int NULL,
    Cd_ContaGerencialAFaturar int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_BandeiraCartao varchar(40) NULL,
    No_TipoBandeiraCartao int NULL,
    Qt_Parcelas int NULL,
    Qt_PrazoRecebimento int NULL,
    Tx_Administracao decimal(18,4) NULL,
    No_TipoBandeiraNfe int NULL,
    No_BandeiraNaConciliadoraCartao int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_BandeiraCartao)
);

CREATE TABLE BandeiraCartaoContratoEDI (
    Cd_AdministradoraCartaoEDI int NOT NULL,
    Cd_BandeiraCartao int NOT NULL,
    Cd_BandeiraCartaoEDI int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    PRIMARY KEY (Cd_AdministradoraCartaoEDI, Cd_BandeiraCartao, Cd_BandeiraCartaoEDI, Cd_PessoaUsuaria)
);

CREATE TABLE BandeiraCartaoEDI (
    Cd_BandeiraCartaoEDI int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_BandeiraCartaoEDI varchar(20) NULL,
    PRIMARY KEY (Cd_BandeiraCartaoEDI)
);

CREATE TABLE BandeiraEDI (
    IdBandeira int NULL,
    NmBandeira varchar(20) NULL
);

CREATE TABLE BD (
    IdBD int NOT NULL,
    DsConexao varchar(300) NULL,
    DsFormatoData varchar(20) NULL,
    IdCliente int NULL,
    NmBD varchar(50) NULL,
    NmEstanciaBD varchar(50) NULL,
    NmFantasiaCliente varchar(100) NULL,
    NoTipoBD int NULL,
    NoPorta int NULL,
    NoLocalidadeBD int NULL,
    PRIMARY KEY (IdBD)
);

CREATE TABLE Bico (
    Cd_Agencia int NULL,
    Cd_AltPreco int NULL,
    Cd_AutomacaoBomba int NULL,
    Cd_Banco int NULL,
    Cd_Bico int NOT NULL,
    Cd_Bomba int NULL,
    Cd_Caixa int NULL,
    Cd_Conta varchar(20) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Cd_Veiculo varchar(8) NULL,
    De_EnderecoLogicoBico varchar(2) NULL,
    De_Status varchar(10) NULL,
    Ds_Bico varchar(2) NULL,
    Ds_SequenciaLeituraEncerrante varchar(5) NULL,
    Fl_AlterarPrecoAutomacao bit NULL,
    Fl_AutorizarAbastecimento bit NULL,
    Fl_BloquearBico bit NULL,
    Hr_UltimaConferenciaEncerrante datetime NULL,
    Ic_BaixaAutomatica bit NULL,
    Ic_BloqueadoPorFaltaDeCaixa bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_ComputadorBaixaAutomatica varchar(30) NULL,
    Nm_IdDocumento varchar(20) NULL,
    No_Bomba int NULL,
    No_ChecksumPAF int NULL,
    No_EncerranteInicial float NULL,
    No_Hodometro int NULL,
    No_Mangueira int NULL,
    No_SequenciaDeEncerrante int NULL,
    No_TipoControleResponsabilidade int NULL,
    No_TipoPagamento int NULL,
    No_TipoVencimento int NULL,
    No_UltEncerrante float NULL,
    No_UltEncerranteAutomacao float NULL,
    No_UltimoSequencialAutomacaoConferido int NULL,
    Qt_AbaMed float NULL,
    Qt_Diferenca float NULL,
    Qt_DiferencaEncerranteMecanico float NULL,
    Qt_Emitir float NULL,
    Qt_LitrosReinicioAutomacao int NULL,
    Qt_ReinicioAutomacao int NULL,
    Tx_Acrescimo decimal(18,4) NULL,
    Tx_Desconto decimal(18,4) NULL,
    Tx_DescontoAbastecimento decimal(18,4) NULL,
    Vl_Abastecimento decimal(18,4) NULL,
    Vl_Acrescimo decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Ic_Ativo bit NULL,
    PRIMARY KEY (Cd_Bico, Cd_PessoaUsuaria)
);

CREATE TABLE BicosComQuebraContinuidadeEncerrantes (
    Cd_PessoaUsuaria int NULL,
    Cd_Bico int NULL,
    No_SequenciaDeEncerrante int NULL,
    No_EncerranteInicial decimal(18,4) NULL,
    No_EncerranteFinal decimal(18,4) NULL,
    Qt_Venda decimal(18,4) NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL
);

CREATE TABLE Boleto (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_CarteiraBoleto int NULL,
    Cd_Conta int NULL,
    Cd_ContaAReceber int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Documento varchar(20) NULL,
    Ds_NossoNumero varchar(20) NULL,
    Dt_GeracaoBoleto date NULL,
    Dt_Vencimento date NULL,
    Dt_GeracaoRemessa datetime NULL,
    Ic_Aceite bit NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_Situacao int NULL,
    Vl_MoraDia decimal(18,4) NULL,
    Vl_Multa decimal(18,4) NULL,
    No_AndamentoBoleto int NULL,
    NmCarteiraBoleto varchar(150) NULL,
    PRIMARY KEY (Cd_ContaAReceber, Cd_PessoaUsuaria)
);

CREATE TABLE Bomba (
    Cd_Bomba int NOT NULL,
    Cd_ModeloBomba int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_SerieBomba varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    No_ChecksumPAF int NULL,
    PRIMARY KEY (Cd_Bomba, Cd_PessoaUsuaria)
);

CREATE TABLE Brinde (
    Cd_Brinde int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_DisponivelParaResgateDePontosFidelidade bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Brinde varchar(50) NULL,
    Qt_Ponto decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Brinde, Cd_PessoaUsuaria)
);

CREATE TABLE BrindeConcedido (
    Cd_Brinde int NULL,
    Cd_BrindeConcedido int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_Promocao int NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_CupomFiscal int NULL,
    No_Impressora int NULL,
    Qt_Brinde decimal(18,4) NULL,
    Qt_Produto decimal(18,4) NULL,
    Cd_TipoNF int NULL,
    No_Nota int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Ic_ImprimirUmaUnidadePorRelatorio bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_BrindeConcedido, Cd_PessoaUsuaria)
);

CREATE TABLE BrindeFidelidade (
    Cd_BrindeFidelidade int NOT NULL,
    Ic_DisponivelParaResgate int NULL,
    Ic_Sincronizado bit NULL,
    Im_Brinde varbinary(max) NULL,
    Nm_Brinde varchar(50) NULL,
    No_TipoBrindeFidelidade int NULL,
    Qt_Ponto decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    PRIMARY KEY (Cd_BrindeFidelidade)
);

CREATE TABLE CacheLanContaGerencial (
    Id_SerieHD varchar(255) NULL,
    Ds_Titulo varchar(255) NULL,
    Ds_ContaGerencial varchar(255) NULL,
    Cd_ContaGerencial int NULL,
    Dt_Lancamento datetime NULL,
    Nm_Historico varchar(80) NULL,
    Vl_Lancamento decimal(18,4) NULL
);

CREATE TABLE CacheMargemContribuicao (
    Id_SerieHD varchar(255) NULL,
    Cd_Produto int NULL,
    Nm_Produto varchar(120) NULL,
    Nm_GrupoProduto varchar(30) NULL,
    Qt_Unidade float NULL,
    Vl_VendaMedio decimal(18,4) NULL,
    Vl_CustoMedio decimal(18,4) NULL,
    Vl_TotalCusto decimal(18,4) NULL,
    Vl_TotalVenda decimal(18,4) NULL,
    Tx_MargemCompra decimal(18,4) NULL,
    Tx_MargemVenda decimal(18,4) NULL,
    Vl_MargemContribuicaoUnitaria decimal(18,4) NULL,
    Vl_TotalMargemContribuicao decimal(18,4) NULL
);

CREATE TABLE CacheResumoFinanceiro (
    Id_SerieHD varchar(255) NULL,
    No_Grupo int NULL,
    Ds_Grupo varchar(150) NULL,
    No_Item int NULL,
    Ds_Item varchar(150) NULL,
    Cd_Pessoa int NULL,
    Nm_Pessoa varchar(100) NULL,
    Dt_Vencimento datetime NULL,
    Vl_Total decimal(18,4) NULL
);

CREATE TABLE Caixa (
    Cd_Caixa int NULL,
    Cd_Funcionario int NOT NULL,
    Cd_FuncionarioControladorEstoquePv int NULL,
    Cd_FuncionarioEstoquePvAnterior int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Situacao int NULL,
    Cd_TipoCaixa int NULL,
    Dt_Abertura datetime NOT NULL,
    Dt_AberturaControladorEstoquePv datetime NULL,
    Dt_AberturaEstoquePvAnterior datetime NULL,
    Dt_Fechamento date NULL,
    Dt_LancamentoCaixaGeral date NULL,
    Fl_Conferido int NULL,
    Fl_Recebimentos int NULL,
    Fl_TotCombustiveisVendidos int NULL,
    Fl_TotContasRec int NULL,
    Fl_TotProdutosVend int NULL,
    Fl_TotServicos int NULL,
    Fl_VendaCredito int NULL,
    Hr_Abertura varchar(8) NULL,
    Hr_Fechamento varchar(8) NULL,
    Ic_Sincronizado bit NULL,
    No_ModoCalculoDinheiroNoCaixaVendasRecebimentos int NULL,
    No_ModoControleEstoqueProdutos int NULL,
    No_Sequencial int NOT NULL,
    No_SequencialControladorEstoquePv int NULL,
    No_SequencialEstoquePvAnterior int NULL,
    Vl_AbastecimentosPendentes decimal(18,4) NULL,
    Vl_Comissao decimal(18,4) NULL,
    Vl_CredOutroCaixa decimal(18,4) NULL,
    Vl_DebOutroCaixa decimal(18,4) NULL,
    Vl_DescontoCF decimal(18,4) NULL,
    Vl_Diferenca decimal(18,4) NULL,
    Vl_FaltaSangria decimal(18,4) NULL,
    Vl_OutrosCreditos decimal(18,4) NULL,
    Vl_OutrosDebitos decimal(18,4) NULL,
    Vl_Recebimentos decimal(18,4) NULL,
    Vl_Resultado decimal(18,4) NULL,
    Vl_SobraSangria decimal(18,4) NULL,
    Vl_Suprimento decimal(18,4) NULL,
    Vl_TotCombustiveisVend decimal(18,4) NULL,
    Vl_TotContasRec decimal(18,4) NULL,
    Vl_TotCreditos decimal(18,4) NULL,
    Vl_TotDebitos decimal(18,4) NULL,
    Vl_TotProdutosVend decimal(18,4) NULL,
    Vl_TotServicos decimal(18,4) NULL,
    Vl_Vales decimal(18,4) NULL,
    Vl_VendaCredito decimal(18,4) NULL,
    Ic_UniaoDeCaixa bigint NULL,
    Vl_TotalEntrega decimal(18,4) NULL,
    Cd_FolhaDePagamento int NULL,
    PRIMARY KEY (Cd_Funcionario, Cd_PessoaUsuaria, Dt_Abertura, No_Sequencial)
);

CREATE TABLE CarCob (
    Cd_CarCob int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_CarCob varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CarCob, Cd_PessoaUsuaria)
);

CREATE TABLE CargaFila (
    Cd_Caixa int NULL,
    Cd_CargaFila int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SequencialCartaFrete int NULL,
    Cd_TerminalDescarga int NULL,
    Cd_Transportadora int NULL,
    Cd_Veiculo varchar(8) NULL,
    Ds_Obervacao varchar(300) NULL,
    Dt_ChamadaDescarga datetime NULL,
    Dt_Chegada datetime NULL,
    Dt_Retorno datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ChamadaFila int NULL,
    No_Ctrc int NULL,
    No_NotaFiscal int NULL,
    No_Situacao int NULL,
    Qt_PesoDestino decimal(18,4) NULL,
    Qt_PesoOrigem decimal(18,4) NULL,
    Vl_Mercadoria decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CargaFila, Cd_PessoaUsuaria)
);

CREATE TABLE CartaFrete (
    Cd_Caixa int NULL,
    Cd_Cliente int NULL,
    Cd_ContaAReceber int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SequencialCartaFrete int NOT NULL,
    Cd_TipoCartaFrete int NULL,
    Ds_CartaFrete varchar(20) NULL,
    Ds_Observacao varchar(300) NULL,
    Dt_Faturamento datetime NULL,
    Dt_Inclusao datetime NULL,
    Dt_Vencimento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_FormaDescontoQuebra int NULL,
    No_SituacaoCartaFrete int NULL,
    No_TipoPesoParaCalculo int NULL,
    Qt_PesoChegada decimal(18,4) NULL,
    Qt_PesoParaCalculo decimal(18,4) NULL,
    Qt_PesoQuebra decimal(18,4) NULL,
    Qt_PesoSaida decimal(18,4) NULL,
    Qt_PesoToleranciaQuebra decimal(18,4) NULL,
    Tx_ToleranciaQuebra decimal(18,4) NULL,
    Vl_Adiantamento decimal(18,4) NULL,
    Vl_CartaFrete decimal(18,4) NULL,
    Vl_Classificacao decimal(18,4) NULL,
    Vl_CustoMercadoria decimal(18,4) NULL,
    Vl_DescontoQuebra decimal(18,4) NULL,
    Vl_Estadia decimal(18,4) NULL,
    Vl_FaltaMercadoria decimal(18,4) NULL,
    Vl_FretePeso decimal(18,4) NULL,
    Vl_ICMS decimal(18,4) NULL,
    Vl_IRRF decimal(18,4) NULL,
    Vl_Mercadoria decimal(18,4) NULL,
    Vl_Outros decimal(18,4) NULL,
    Vl_RetencaoINSS decimal(18,4) NULL,
    Vl_Seguro decimal(18,4) NULL,
    Vl_SestSenat decimal(18,4) NULL,
    Vl_ValePedagio decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SequencialCartaFrete)
);

CREATE TABLE Cartao (
    Cd_Cartao int NOT NULL,
    Cd_Cliente int NULL,
    Cd_CnpjCpf varchar(18) NULL,
    Cd_IEstRg varchar(25) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCartao int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Pessoa varchar(40) NULL,
    No_TipoPessoa int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cartao, Cd_PessoaUsuaria, Cd_TipoCartao)
);

CREATE TABLE CartaoFidelidade (
    Cd_CartaoFidelidade int NOT NULL,
    Cd_ClienteFidelidade int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Portador varchar(50) NULL,
    PRIMARY KEY (Cd_CartaoFidelidade)
);

CREATE TABLE CartaoRfId (
    Cd_Pessoa int NULL,
    Cd_Veiculo varchar(8) NULL,
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Etiqueta varchar(16) NULL,
    Ds_IdentificadorCartao varchar(16) NOT NULL,
    Ds_TipoAtualizacaoAutomacao varchar(1) NULL,
    Ic_Sincronizado bit NULL,
    No_PosicaoRegistro int NULL,
    Im_Etiqueta image NULL,
    Im_Veiculo image NULL,
    No_TipoIdentificacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_IdentificadorCartao)
);

CREATE TABLE CarteiraBoleto (
    Cd_Agencia int NOT NULL,
    Cd_Banco int NOT NULL,
    Cd_CarteiraBoleto int NOT NULL,
    Cd_Conta int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_NumeroConvenio varchar(30) NULL,
    Ds_PrimeiraInstrucaoBoleto varchar(100) NULL,
    Ds_SegundaInstrucaoBoleto varchar(100) NULL,
    Ic_Ativa bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_UtilizarNoBdEmNossoNumero bit NULL,
    Nm_CarteiraBoleto varchar(50) NULL,
    No_BDFezAtualizacao int NULL,
    No_MaximoNossoNumero int NULL,
    No_ProximoNossoNumero int NULL,
    No_TipoArquivoRemessaERetorno int NULL,
    Ds_LocalPagamento varchar(100) NULL,
    Ic_GerarMensagemVariavelRemessa bit NULL,
    Tx_DeJurosAposVencimento decimal(18,4) NULL,
    Tx_DeMultaAposVencimento decimal(18,4) NULL,
    PRIMARY KEY (Cd_Agencia, Cd_Banco, Cd_CarteiraBoleto, Cd_Conta, Cd_PessoaUsuaria)
);

CREATE TABLE CentroDeCustoCliente (
    Cd_CentroDeCustoCliente int NOT NULL,
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_CentroDeCustoCliente varchar(50) NULL,
    No_ModoControleFornecimento int NULL,
    PRIMARY KEY (Cd_CentroDeCustoCliente, Cd_Cliente, Cd_PessoaUsuaria)
);

CREATE TABLE CentroDeResultado (
    Cd_CentroDeResultado int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_CentroDeResultado varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CentroDeResultado, Cd_PessoaUsuaria)
);

CREATE TABLE CEP (
    Cd_Bairro int NULL,
    Cd_Cidade int NULL,
    Cd_Ep varchar(9) NOT NULL,
    Cd_TipoLogradouro int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Logradouro varchar(100) NULL,
    No_BDFezAtualizacao int NULL,
    PRIMARY KEY (Cd_Ep)
);

CREATE TABLE Certificado (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Certificado varchar(100) NOT NULL,
    Ds_Token1 varchar(6) NULL,
    Ds_Token2 varchar(100) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_Certificado)
);

CREATE TABLE CEST (
    Cd_CEST varchar(7) NOT NULL,
    Ds_CEST varchar(300) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST)
);

CREATE TABLE CFOP (
    Cd_Cfop int NOT NULL,
    Ds_Cfop varchar(160) NULL,
    Ic_GeraCreditoIcms bit NULL,
    Ic_GeraCreditoPisCofins bit NULL,
    Ic_Sincronizado bit NULL,
    No_NaturezaPisCofins int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cfop)
);

CREATE TABLE ChaveLiberacao (
    Ds_ChaveLiberacao varchar(10) NULL,
    Dt_Liberacao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Serie varchar(32) NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (No_Serie)
);

CREATE TABLE CheckSumTabela (
    Nm_Tabela varchar(100) NOT NULL,
    No_CheckSum int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Nm_Tabela)
);

CREATE TABLE ChequeEmDepositoCCBancaria (
    Cd_DepositoCCBancaria int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_DepositoCCBancaria, Cd_PessoaUsuaria, No_Recebimento)
);

CREATE TABLE ChequeReapresentado (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_Devolucao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Historico varchar(50) NULL,
    Dt_Debito datetime NULL,
    Dt_Deposito datetime NULL,
    Ic_Sincronizado bit NULL,
    No_LanCcBancariaDebito int NULL,
    No_LanCcBancariaDeposito int NULL,
    Vl_Cheque decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Devolucao, Cd_PessoaUsuaria)
);

CREATE TABLE ChequeTroco (
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Inclusao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Estado int NULL,
    No_LanCcBancaria int NOT NULL,
    No_LoteChequeTroco int NULL,
    No_RecebimentoSuprimento int NULL,
    No_RecebimentoTroco int NULL,
    Ds_Extenso1 varchar(80) NULL,
    Ds_Extenso2 varchar(80) NULL,
    Cd_Produto int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LanCcBancaria)
);

CREATE TABLE Cidade (
    Cd_Cidade int NOT NULL,
    Cd_CidadeIBGE int NULL,
    Cd_EpFinal varchar(9) NULL,
    Cd_EpInicial varchar(9) NULL,
    Cd_UF int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Cidade varchar(40) NULL,
    IdCidade int NULL,
    No_CheckSumPAF int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao int NULL,
    PRIMARY KEY (Cd_Cidade)
);

CREATE TABLE ClassificacaoFiscalProduto (
    Cd_PessoaUsuaria int NOT NULL,
    No_Mes int NOT NULL,
    No_Ano int NOT NULL,
    Cd_Produto int NOT NULL,
    Tx_IcmsStAnterior decimal(5,2) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Mes, No_Ano, Cd_Produto)
);

CREATE TABLE Cliente (
    Cd_CarCob int NULL,
    Cd_Cliente int NULL,
    Cd_CondPagCartaFrete int NULL,
    Cd_GrupoCliente int NULL,
    Cd_Pag int NULL,
    Cd_PessoaUsuaria int NULL,
    Ds_EMail varchar(200) NULL,
    Ds_ObservacaoNfFatura varchar(250) NULL,
    Fl_BloqAutCredito int NULL,
    Fl_CanCredito int NULL,
    Fl_CarCob1 int NULL,
    Fl_CarCob2 int NULL,
    Fl_CarCob3 int NULL,
    Fl_ChequeEmissao int NULL,
    Fl_ChequeEmissaoPreDatado int NULL,
    Fl_ChequeTerceiro int NULL,
    Fl_CupomAssinado int NULL,
    Fl_DigCampoExtraCF int NULL,
    Fl_ProAdmCobranca int NULL,
    Fl_SempreConsultarCheque int NULL,
    Ic_DestacarIcmsST bit NULL,
    Ic_ExigirHodometroNaVenda bit NULL,
    Ic_ExigirRequisicaoNaVenda bit NULL,
    Ic_MascaraCampoExtraCF varchar(50) NULL,
    Ic_PermitidoCartaFrete int NULL,
    Ic_PermitidoNegociarPrecoCartaFrete bit NULL,
    Ic_PermitidoNegociarPrecoVendaAcertada bit NULL,
    Ic_PermitidoVale bit NULL,
    Ic_RestringirVeiculo bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_EMailAtualizacao varchar(200) NULL,
    Nm_EMailContasPagar varchar(200) NULL,
    Nm_InfFreAba varchar(150) NULL,
    Nm_Observacao varchar(30) NULL,
    Nm_RefBan1 varchar(45) NULL,
    Nm_RefBan2 varchar(45) NULL,
    Nm_RefBan3 varchar(45) NULL,
    Nm_RefCom1 varchar(45) NULL,
    Nm_RefCom2 varchar(45) NULL,
    Nm_RefCom3 varchar(45) NULL,
    Nm_RefPes1 varchar(45) NULL,
    Nm_RefPes2 varchar(45) NULL,
    Nm_RefPes3 varchar(45) NULL,
    No_ConcederBrinde int NULL,
    No_LayOutArqImpCartoes int NULL,
    No_ModoRelacionarCupomNfe int NULL,
    No_QuandoConsiderarCondEspecialPreco int NULL,
    No_RestricaoDeVenda int NULL,
    No_SituacaoCredito int NULL,
    No_TipoEnvioNF int NULL,
    No_TipoPagamento int NULL,
    No_TipoPesoCalculoFrete int NULL,
    Te_LblCampoExtraCF varchar(20) NULL,
    TL_RefBan1 varchar(13) NULL,
    Tl_RefBan2 varchar(13) NULL,
    Tl_RefBan3 varchar(13) NULL,
    Tl_RefCom1 varchar(13) NULL,
    Tl_RefCom2 varchar(13) NULL,
    Tl_RefCom3 varchar(13) NULL,
    Tl_RefPes1 varchar(13) NULL,
    Tl_RefPes2 varchar(13) NULL,
    Tl_RefPes3 varchar(13) NULL,
    Tx_AcrPag decimal(18,4) NULL,
    Tx_DesPag decimal(18,4) NULL,
    Vl_Limite decimal(18,4) NULL,
    Vl_Salario decimal(18,4) NULL,
    Ds_Observacao varchar(8000) NULL,
    Nm_ApelidoPortalCliente varchar(10) NULL,
    Ic_MostrarLimiteDisponivelNaNfce bit NULL,
    Ic_GerarBoletoNoFaturamento bit NULL,
    IdCliente int NULL,
    CdCnpjOucCpf varchar(18) NULL,
    DsEmailBackupNuvem varchar(50) NULL,
    DsIPServidorHospedado varchar(15) NULL,
    DsTelefone varchar(59) NULL,
    NmApelido varchar(30) NULL,
    NmCliente varchar(50) NULL,
    NoPortaHospedado int NULL,
    NoSituacao int NULL,
    NoInterface int NULL
);

CREATE TABLE ClienteFidelidade (
    Cd_ClienteFidelidade int NOT NULL,
    Cd_GrupoCliente int NULL,
    Ds_CriptoSenha varchar(32) NULL,
    Ds_Email varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    Im_ClienteFidelidade image NULL,
    PRIMARY KEY (Cd_ClienteFidelidade)
);

CREATE TABLE CodRegSaida (
    Cd_Cfop varchar(4) NOT NULL,
    Cd_CodIntegrado int NULL,
    Cd_Contabil varchar(10) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_DescProduto varchar(20) NULL,
    Nm_DescRecebimento varchar(20) NULL,
    Tp_Produto int NOT NULL,
    Tp_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cfop, Cd_PessoaUsuaria, Tp_Produto, Tp_Recebimento)
);

CREATE TABLE ColetaDeSangria (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Observacao varchar(100) NULL,
    Dt_ColetaSangria datetime NULL,
    Ic_Sincronizado bit NULL,
    No_LanCcBancaria int NULL,
    No_ColetaDeSangria int NOT NULL,
    Cd_TipoSangria int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ColetaDeSangria)
);

CREATE TABLE ComandaEletronica (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ComandaEletronica int NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ComandaEletronica)
);

CREATE TABLE ComboProduto (
    Cd_ComboProduto int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_ComboProduto varchar(40) NULL,
    Vl_Preco decimal(18,4) NULL,
    Im_ComboProduto image NULL,
    Ic_Ativo bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ComboProduto, Cd_PessoaUsuaria)
);

CREATE TABLE ComprovanteDeVendaEDI (
    DsAutorizacao varchar(10) NULL,
    DsComprovanteVenda varchar(20) NULL,
    DsNumeroCartao varchar(20) NULL,
    DsTerminal varchar(8) NULL,
    DtComprovanteVenda datetime NULL,
    IdAdministradoraCartao int NULL,
    IdArquivoEDI int NULL,
    IdComprovanteVenda bigint NULL,
    IdMotivoRejeicao int NULL,
    IdResumoDeVenda bigint NULL,
    IdTipoCaptura int NULL,
    NoEstabelecimento int NULL,
    VlComprovanteVenda decimal(18,4) NULL,
    VlDesconto decimal(18,4) NULL,
    VlGorjeta decimal(18,4) NULL,
    VlLiquido decimal(18,4) NULL,
    VlComissao decimal(18,4) NULL,
    IcGeradoDaVenda bit NULL,
    DtCredito datetime NULL
);

CREATE TABLE Computador (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Certificado varchar(100) NULL,
    Nm_Computador varchar(100) NOT NULL,
    Ds_Serie varchar(100) NOT NULL,
    Ic_Sincronizado bit NULL,
    Dt_MaximaEnvioNfeOffLine datetime NULL,
    No_VersaoTLS int NULL,
    Qt_MinutoNfeOffLine int NULL,
    Ds_PortaSerial varchar(8) NULL,
    Ds_CaminhoBaseGunnebo varchar(100) NULL,
    Ds_IPServidorGunnebo varchar(15) NULL,
    No_PDVGunnebo int NULL,
    Qt_SegundosEntrarOffLine int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Nm_Computador, Ds_Serie)
);

CREATE TABLE ConBan (
    Cd_Agencia int NOT NULL,
    Cd_Banco int NOT NULL,
    Cd_ClienteBanco int NULL,
    Cd_ConBan int NULL,
    Cd_Conta int NOT NULL,
    Cd_ContaCMC7 varchar(10) NULL,
    Cd_ContaGerencialAtivo int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Telefone varchar(59) NULL,
    Dv_Agencia varchar(1) NULL,
    Dv_Conta varchar(2) NULL,
    Ic_Sincronizado bit NULL,
    Nm_Correntista varchar(40) NULL,
    Nm_Gerente varchar(20) NULL,
    Vl_LimiteChequeEsp decimal(18,4) NULL,
    Ic_UtilizaChequeTroco bit NULL,
    Ds_ConvenioNoBanco varchar(20) NULL,
    Ic_UtilizaExtratoArquivoOFX bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Agencia, Cd_Banco, Cd_Conta, Cd_PessoaUsuaria)
);

CREATE TABLE ConciliacaoEstoqueSisTubulacao (
    Cd_FuncionarioFez int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SisTubulacao int NOT NULL,
    Dt_Conciliacao datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Diferenca float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SisTubulacao, Dt_Conciliacao)
);

CREATE TABLE ConciliacaoEstoqueTanques (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Conciliacao datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Tanque int NOT NULL,
    Qt_Estoque float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Conciliacao, No_Tanque)
);

CREATE TABLE ConciliacaoOFX (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ConciliacaoOFX bigint NOT NULL,
    Cd_Usuario int NULL,
    Dt_Atualizacao datetime NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ConciliacaoOFX)
);

CREATE TABLE ConciliadoraCartao (
    Cd_ConciliadoraCartao int NOT NULL,
    Nm_ConciliadoraCartao varchar(40) NULL,
    PRIMARY KEY (Cd_ConciliadoraCartao)
);

CREATE TABLE CondicaoDeUsoCorrecaoCte (
    Cd_CondecaoDeUsoCorrecaoCte int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_CondicaoDeUsoCorrecaoCte varchar(2000) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_CondecaoDeUsoCorrecaoCte, Cd_PessoaUsuaria)
);

CREATE TABLE Conexao (
    IdConexao int NOT NULL,
    CdAutomacaoBomba int NULL,
    CdMedidorDeTanque int NULL,
    CdFazenda int NULL,
    CdPessoaUsuaria int NULL,
    DsFormatoData varchar(10) NULL,
    HrUltimoAcesso varchar(255) NULL,
    IdBD int NULL,
    IdDispositivo int NULL,
    IdModuloSistema int NULL,
    IdPosto int NULL,
    IdUsuarioExterno int NULL,
    NoTipoConexao int NULL,
    IdServicoWeb int NULL,
    DsSerieHD varchar(255) NULL,
    NmDispositivo varchar(150) NULL,
    NmUsuario varchar(50) NULL,
    DsCriptoSenha varchar(32) NULL,
    IdCliente int NULL,
    PRIMARY KEY (IdConexao)
);

CREATE TABLE ConferenciaDeColetaDeSangria (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Observacao varchar(100) NULL,
    Dt_ConferenciaDeColetaDeSangria datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ColetaDeSangria int NOT NULL,
    No_LanCcBancaria int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ColetaDeSangria)
);

CREATE TABLE ConPag (
    Cd_ConPag int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_TipoFaturamento int NULL,
    Qt_A1 int NULL,
    Qt_A2 int NULL,
    Qt_A3 int NULL,
    Qt_A4 int NULL,
    Qt_A5 int NULL,
    Qt_De1 int NULL,
    Qt_De2 int NULL,
    Qt_De3 int NULL,
    Qt_De4 int NULL,
    Qt_De5 int NULL,
    Qt_DiasPrazo int NULL,
    Qt_Fechamento1 int NULL,
    Qt_Fechamento2 int NULL,
    Qt_Fechamento3 int NULL,
    Qt_Fechamento4 int NULL,
    Qt_Fechamento5 int NULL,
    Qt_Pagamento1 int NULL,
    Qt_Pagamento2 int NULL,
    Qt_Pagamento3 int NULL,
    Qt_Pagamento4 int NULL,
    Qt_Pagamento5 int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ConPag, Cd_PessoaUsuaria)
);

CREATE TABLE ConsultaCheque (
    Cd_Agencia int NOT NULL,
    Cd_Banco int NOT NULL,
    Cd_CgcCpf0 varchar(18) NULL,
    Cd_CgcCpf1 varchar(18) NULL,
    Cd_Cmc7 varchar(30) NULL,
    Cd_Conta varchar(20) NOT NULL,
    Cd_Tipo0 int NULL,
    Cd_Tipo1 int NULL,
    Dt_Consulta datetime NULL,
    Dt_Vencimento datetime NULL,
    Fl_Consultado bit NULL,
    Fl_ReceberCheque bit NULL,
    Hr_Consulta varchar(8) NULL,
    Ic_LiberadoComRestricoes bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_IdDocumento varchar(20) NOT NULL,
    Nm_ResConsulta0 varchar(255) NULL,
    Nm_ResConsulta1 varchar(255) NULL,
    No_DDD0 int NULL,
    No_DDD1 int NULL,
    No_DigitoDocumento varchar(1) NULL,
    No_Maquina int NULL,
    No_Telefone0 int NULL,
    No_Telefone1 int NULL,
    No_TipoConsulta0 int NULL,
    No_TipoConsulta1 int NULL,
    Tp_Consulta0 varchar(1) NULL,
    Tp_Consulta1 varchar(1) NULL,
    Tp_Operacao int NULL,
    Vl_Cheque decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Agencia, Cd_Banco, Cd_Conta, Nm_IdDocumento)
);

CREATE TABLE ConsumoComandaEletronica (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Andamento int NULL,
    No_ComandaEletronica int NOT NULL,
    No_ConsumoComandaEletronica int NOT NULL,
    No_CupomFiscal int NULL,
    No_Impressora int NULL,
    No_Item int NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ComandaEletronica, No_ConsumoComandaEletronica)
);

CREATE TABLE ContaAPagar (
    Cd_BancoContaAPagar int NULL,
    Cd_FPag int NULL,
    Cd_Pessoa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoContaAPagar int NULL,
    Dt_Lancamento date NULL,
    Dt_Vencimento datetime NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    Id_DocumentoFornecedor varchar(25) NULL,
    No_CodigoBarras varchar(47) NULL,
    No_ContasAPagar int NOT NULL,
    No_SeqDespesa int NULL,
    No_Situacao int NULL,
    Qt_DiasProtesto int NULL,
    Vl_Acrescimo decimal(18,4) NULL,
    Vl_Debito decimal(18,4) NULL,
    Vl_Descontos decimal(18,4) NULL,
    Vl_MoraDiaria decimal(18,4) NULL,
    Vl_MoraMulta decimal(18,4) NULL,
    Vl_Pagamentos decimal(18,4) NULL,
    Vl_SaldoDebito decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ContasAPagar)
);

CREATE TABLE ContaAPagarDeDespesa (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ContasAPagar int NOT NULL,
    No_Despesa int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ContasAPagar, No_Despesa)
);

CREATE TABLE ContaAPagarDeNotaEntrada (
    Cd_Fornecedor int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ContasAPagar int NOT NULL,
    No_Nota int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Fornecedor, Cd_PessoaUsuaria, Cd_TipoNF, No_ContasAPagar, No_Nota)
);

CREATE TABLE ContaAReceber (
    Cd_Agencia int NULL,
    Cd_AgenciaContrapartida int NULL,
    Cd_Banco int NULL,
    Cd_BancoContrapartida int NULL,
    Cd_CarCob int NULL,
    Cd_Cmc7 varchar(30) NULL,
    Cd_Conta varchar(20) NULL,
    Cd_ContaAReceber int NOT NULL,
    Cd_ContaContrapartida int NULL,
    Cd_Funcionario int NULL,
    Cd_Origem int NULL,
    Cd_Pessoa int NULL,
    Cd_PessoaAvalista int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_RecebimentoOrigem int NULL,
    Cd_TipoContaAReceber int NULL,
    Ds_Observacao varchar(100) NULL,
    Dt_BloqueioCredito datetime NULL,
    Dt_Emissao datetime NULL,
    Dt_ExcNegativo datetime NULL,
    Dt_IncInsoluvel datetime NULL,
    Dt_IncNegativo datetime NULL,
    Dt_Lanc datetime NULL,
    Dt_ProCarCob datetime NULL,
    Dt_Vencimento datetime NULL,
    Dt_VencPro datetime NULL,
    Fl_LiberarXdiasJuros int NULL,
    Ic_Avalista bit NULL,
    Ic_EFechamento bit NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_IdDocumento varchar(20) NULL,
    No_LanCcBancaria int NULL,
    No_SituacaoPagamento int NULL,
    No_TipoFaturamento int NULL,
    Qt_DiasAtraso int NULL,
    Qt_DiasPro int NULL,
    Tp_ProCarCob varchar(1) NULL,
    Tx_Mora decimal(18,4) NULL,
    Vl_AcrPag decimal(18,4) NULL,
    Vl_ComJuros decimal(18,4) NULL,
    Vl_Debito decimal(18,4) NULL,
    Vl_DesPag decimal(18,4) NULL,
    Vl_Pagamentos decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaAReceber, Cd_PessoaUsuaria)
);

CREATE TABLE ContaAReceberDeReceita (
    Cd_ContaAReceber int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Receita int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaAReceber, Cd_PessoaUsuaria, No_Receita)
);

CREATE TABLE ContaContabil (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ContaReferenciadoRFB varchar(60) NULL,
    Ds_IdentificacaoContaContabil varchar(30) NOT NULL,
    Ds_IdentificacaoContaContabil2 varchar(30) NULL,
    Ds_IndicadorConta varchar(1) NULL,
    Dt_InclusaoOuAlteracao datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_ContaContabil varchar(60) NULL,
    No_Natureza int NULL,
    No_NivelConta int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_IdentificacaoContaContabil)
);

CREATE TABLE ContaDRE (
    Cd_ContaDRE int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SubGrupoContaDRE int NULL,
    Ds_ContaDRE varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaDRE, Cd_PessoaUsuaria)
);

CREATE TABLE ContaFidelidade (
    Cd_ClienteFidelidade int NULL,
    Cd_ContaFidelidade int NOT NULL,
    Cd_Veiculo varchar(8) NULL,
    No_TipoContaFidelidade int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_ContaFidelidade)
);

CREATE TABLE ContaGerencial (
    Cd_ContaDRE int NULL,
    Cd_ContaGerencial int NOT NULL,
    Cd_ContaPosicaoLiquidez int NULL,
    Cd_Despesa int NULL,
    Cd_LancDespesa int NULL,
    Cd_Nivel1 int NULL,
    Cd_Nivel2 int NULL,
    Cd_Nivel3 int NULL,
    Cd_Nivel4 int NULL,
    Cd_Nivel5 int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Folha bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_ContaGerencial varchar(150) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaGerencial, Cd_PessoaUsuaria)
);

CREATE TABLE ContaPortalCliente (
    IdContaPortalCliente int NOT NULL,
    CdClienteNoPosto int NULL,
    DsContaPortalCliente varchar(100) NULL,
    IdConexao int NULL,
    CdPessoaUsuaria int NULL,
    PRIMARY KEY (IdContaPortalCliente)
);

CREATE TABLE ContaPosicaoLiquidez (
    Cd_ContaPosicaoLiquidez int NOT NULL,
    Cd_Nivel1 int NULL,
    Cd_Nivel2 int NULL,
    Cd_Nivel3 int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_ContaPosicaoLiquidez varchar(50) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaPosicaoLiquidez, Cd_PessoaUsuaria)
);

CREATE TABLE ContratoAdministradoraCartao (
    Cd_AdministradoraCartao int NOT NULL,
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_AdministradoraCartao, Cd_PessoaUsuaria)
);

CREATE TABLE ContratoEDI (
    Cd_AdministradoraCartaoEDI int NOT NULL,
    Cd_BandeiraCartaoEDI int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_InicioUtilizacaoEDI datetime NULL,
    Ic_Sincronizado bit NULL,
    Tx_Administracao decimal(18,4) NULL,
    PRIMARY KEY (Cd_AdministradoraCartaoEDI, Cd_BandeiraCartaoEDI, Cd_PessoaUsuaria)
);

CREATE TABLE ControleDeSincronizacao (
    Nm_Tabela varchar(200) NOT NULL,
    No_UltimaAtualizacao bigint NULL,
    No_UltimaAtualizacaoEnviada bigint NULL,
    No_UltimaAtualizacaoRecebida bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Nm_Tabela)
);

CREATE TABLE CorrecaoCte (
    Cd_CondecaoDeUsoCorrecaoCte int NULL,
    Cd_CorrecaoCte int NOT NULL,
    Cd_PessoaEmitente int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCTe int NULL,
    Ds_Alteracao varchar(500) NULL,
    Ds_Correcao varchar(1000) NULL,
    Ds_Evento varchar(60) NULL,
    Ds_GrupoAlterado varchar(20) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_Protocolo varchar(40) NULL,
    Ds_ProtocoloCancelamento varchar(40) NULL,
    Dt_Envio datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_CampoAlterado varchar(20) NULL,
    No_CTe int NULL,
    No_SequencialCorrecao int NULL,
    PRIMARY KEY (Cd_CorrecaoCte, Cd_PessoaUsuaria)
);

CREATE TABLE CorrecaoNotaFiscal (
    Cd_CorrecaoNotaFiscal int NOT NULL,
    Cd_Fornecedor int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNFEntrada int NULL,
    Cd_TipoNFSaida int NULL,
    Ds_Correcao varchar(1000) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_Protocolo varchar(40) NULL,
    Ds_ProtocoloCancelamento varchar(40) NULL,
    Dt_Envio date NULL,
    Ic_Sincronizado bit NULL,
    No_NotaEntrada int NULL,
    No_NotaSaida int NULL,
    No_SequencialNotaSaida int NULL,
    No_SequencialNotaEntrada int NULL,
    No_TipoNotaFiscal int NULL,
    PRIMARY KEY (Cd_CorrecaoNotaFiscal, Cd_PessoaUsuaria)
);

CREATE TABLE CreditoCofins (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_AnoApuracao int NOT NULL,
    No_AnoCredito int NOT NULL,
    No_MesApuracao int NOT NULL,
    No_MesCredito int NOT NULL,
    Vl_Credito decimal(18,4) NULL,
    Vl_CreditoDisponivelParaUtilizacao decimal(18,4) NULL,
    Vl_CreditoExtemporaneo decimal(18,4) NULL,
    Vl_CreditoPeriodoFuturo decimal(18,4) NULL,
    Vl_CreditoUtilizadoEmPeriodosAnteriores decimal(18,4) NULL,
    Vl_CreditoUtilizadoNessePeriodo decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_AnoApuracao, No_AnoCredito, No_MesApuracao, No_MesCredito)
);

CREATE TABLE CreditoPIS (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_AnoApuracao int NOT NULL,
    No_AnoCredito int NOT NULL,
    No_MesApuracao int NOT NULL,
    No_MesCredito int NOT NULL,
    Vl_Credito decimal(18,4) NULL,
    Vl_CreditoDisponivelParaUtilizacao decimal(18,4) NULL,
    Vl_CreditoExtemporaneo decimal(18,4) NULL,
    Vl_CreditoPeriodoFuturo decimal(18,4) NULL,
    Vl_CreditoUtilizadoEmPeriodosAnteriores decimal(18,4) NULL,
    Vl_CreditoUtilizadoNessePeriodo decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_AnoApuracao, No_AnoCredito, No_MesApuracao, No_MesCredito)
);

CREATE TABLE CTe (
    Cd_Cfop int NULL,
    Cd_CidadeFim int NULL,
    Cd_CidadeInicio int NULL,
    Cd_PessoaDestinatario int NULL,
    Cd_PessoaEmitente int NOT NULL,
    Cd_PessoaExpedidor int NULL,
    Cd_PessoaRecebedor int NULL,
    Cd_PessoaRemetente int NULL,
    Cd_PessoaSeguradora int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCTe int NOT NULL,
    Ds_ChaveCTe varchar(44) NULL,
    Ds_ClienteRetira varchar(160) NULL,
    Ds_Cst varchar(4) NULL,
    Ds_InformacoesComplmentares varchar(255) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_OutrasCaracteristicasDaCarga varchar(30) NULL,
    Ds_ProdutoPredominante varchar(60) NULL,
    Dt_PrevistaEntrega datetime NULL,
    Hr_Emissao datetime NULL,
    Ic_ClienteRetira bit NULL,
    Ic_Sincronizado bit NULL,
    No_CTe int NOT NULL,
    No_Modal int NULL,
    No_Modelo int NULL,
    No_Serie int NULL,
    No_StatusCTe int NULL,
    No_TipoCTe int NULL,
    No_TipoEmissao int NULL,
    No_TipoMedida int NULL,
    No_TipoMedida1 int NULL,
    No_Tomador int NULL,
    No_UnidadeMedida int NULL,
    Qt_Carga decimal(18,4) NULL,
    Qt_PesoCarga decimal(18,4) NULL,
    Qt_Volume int NULL,
    Tx_Icms decimal(18,4) NULL,
    Tx_ReducaoBaseCalculo decimal(18,4) NULL,
    Vl_BaseCalculoICMS decimal(18,4) NULL,
    Vl_Credito decimal(18,4) NULL,
    Vl_Frete decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_Receber decimal(18,4) NULL,
    Vl_TotalCarga decimal(18,4) NULL,
    Ds_XML varbinary(max) NULL,
    No_cCT int NULL,
    Cd_ContaAReceber int NULL,
    Cd_PessoaTomador int NULL,
    Cd_Cliente int NULL,
    Cd_ClienteNF int NULL,
    Cd_TipoCtrc int NULL,
    Cd_TipoNF int NULL,
    Ds_ProtocoloCTe varchar(255) NULL,
    Dt_EmissaoCTRCEmitido datetime NULL,
    PRIMARY KEY (Cd_PessoaEmitente, Cd_PessoaUsuaria, Cd_TipoCTe, No_CTe)
);

CREATE TABLE CteMDFe (
    Cd_PessoaUsuaria int NOT NULL,
    No_MDFe int NOT NULL,
    Cd_TipoCTe int NOT NULL,
    Cd_PessoaEmitente int NOT NULL,
    No_CTe int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_MDFe, Cd_TipoCTe, Cd_PessoaEmitente, No_CTe)
);

CREATE TABLE CTRC (
    Cd_Cfop int NULL,
    Cd_Fornecedor int NOT NULL,
    Cd_FornecedorNF int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCtrc int NOT NULL,
    Cd_TipoNF int NULL,
    Ds_ChaveCte varchar(44) NULL,
    Dt_EmissaoCtrc datetime NULL,
    Dt_EmissaoNF datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Ctrc int NOT NULL,
    No_ModalidadeFrete int NULL,
    No_Nf int NULL,
    Vl_BaseCalculoIcms decimal(18,4) NULL,
    Vl_Frete decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_Isenta decimal(18,4) NULL,
    Vl_Nf decimal(18,4) NULL,
    Vl_Outras decimal(18,4) NULL,
    Ds_ChaveNfe varchar(44) NULL,
    No_Despesa int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Fornecedor, Cd_PessoaUsuaria, Cd_TipoCtrc, No_Ctrc)
);

CREATE TABLE CTRCEmitido (
    Cd_Cfop int NULL,
    Cd_Cliente int NULL,
    Cd_ClienteNF int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCtrc int NOT NULL,
    Cd_TipoNF int NULL,
    Ds_ChaveCte varchar(44) NULL,
    Dt_EmissaoCTRCEmitido datetime NULL,
    Dt_EmissaoNF datetime NULL,
    Ic_Sincronizado bit NULL,
    No_CTRCEmitido int NOT NULL,
    No_ModalidadeFrete int NULL,
    No_Nf int NULL,
    Vl_BaseCalculoIcms decimal(18,4) NULL,
    Vl_Frete decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_Isenta decimal(18,4) NULL,
    Vl_Nf decimal(18,4) NULL,
    Vl_Outras decimal(18,4) NULL,
    Cd_Fornecedor int NULL,
    Cd_FornecedorNF int NULL,
    Dt_EmissaoCtrc datetime NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoCtrc, No_CTRCEmitido)
);

CREATE TABLE CupomFiscal (
    Cd_Caixa int NULL,
    Cd_CartaoFidelidade int NULL,
    Cd_Cfop varchar(7) NULL,
    Cd_Cliente int NULL,
    Cd_ContaAReceber int NULL,
    Cd_FuncionarioEfeFechamento int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SequenciaNotaCupom int NULL,
    Cd_SequenciaNotaServico int NULL,
    Cd_TipoNF int NULL,
    Cd_TipoVenda int NULL,
    Cd_Veiculo varchar(8) NULL,
    Cd_Vendedor int NULL,
    Ds_Frota varchar(20) NULL,
    Dt_Conclusao datetime NULL,
    Dt_EfeFechamento datetime NULL,
    Dt_Emissao datetime NOT NULL,
    Dt_Fechamento datetime NULL,
    Dt_Movimento datetime NULL,
    Dt_Vencimento datetime NULL,
    FL_Fechada varchar(1) NULL,
    Fl_IssRetido bit NULL,
    Hr_Emissao varchar(8) NULL,
    Ic_BaixaAutomatica bit NULL,
    Ic_CancelamentoAntesConcluir bit NULL,
    Ic_CupomConcluido bit NULL,
    Ic_Excluido bit NULL,
    Ic_RemanescentePAF bit NULL,
    Ic_Sincronizado bit NULL,
    Id_CampoExtraCF varchar(50) NULL,
    Id_Empenho varchar(18) NULL,
    Nm_IdCliente varchar(30) NULL,
    No_ChecksumPAF int NULL,
    No_ContadorCupomFiscal int NULL,
    No_CupomFiscal bigint NOT NULL,
    No_Impressora bigint NOT NULL,
    No_Km int NULL,
    No_NF int NULL,
    No_Requisicao int NULL,
    Qt_ContReducoes int NULL,
    Tp_ImpNf int NULL,
    Tx_Iss decimal(18,4) NULL,
    Vl_BasCalIcms decimal(18,4) NULL,
    Vl_BasCalIss decimal(18,4) NULL,
    Vl_Cancelamentos decimal(18,4) NULL,
    Vl_DesAcr decimal(18,4) NULL,
    Vl_DescontoCF decimal(18,4) NULL,
    Vl_GTotal decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_Isentas decimal(18,4) NULL,
    Vl_Iss decimal(18,4) NULL,
    Vl_IssRetido decimal(18,4) NULL,
    Vl_NaoTributadoICMS decimal(18,4) NULL,
    Vl_SubTrib decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Vl_TotalLiquido decimal(18,4) NULL,
    Vl_TotProd decimal(18,4) NULL,
    Vl_TotSer decimal(18,4) NULL,
    No_KmAnterior int NULL,
    Qt_MediaKmPorLitro decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    Ds_ProtocoloCancelamento varchar(40) NULL,
    Dt_Entrega datetime NULL,
    No_Entrada int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Emissao, No_CupomFiscal, No_Impressora)
);

CREATE TABLE DepositoCCBancaria (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_DepositoCCBancaria int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_LanPrevisto date NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCaixaGeral int NULL,
    No_LanCcBancaria int NULL,
    Vl_DepositoEmCheque decimal(18,4) NULL,
    Vl_DepositoEmDinheiro decimal(18,4) NULL,
    Id_Lancamento varchar(10) NULL,
    Dt_Movimento date NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_DepositoCCBancaria, Cd_PessoaUsuaria)
);

CREATE TABLE DesbloqueioBico (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_DesbloqueioBico bigint NOT NULL,
    Ds_IdentificacaoCartaoFrentista varchar(16) NULL,
    Ds_IdentificacaoCartaoCliente varchar(16) NULL,
    Cd_Bico tinyint NULL,
    Qt_Litros decimal(6,3) NULL,
    Vl_Total decimal(6,2) NULL,
    No_SituacaoDesbloqueioDoBico int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_DesbloqueioBico)
);

CREATE TABLE Descarga (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoDescarga int NULL,
    Cd_SisTubulacao int NULL,
    Ic_Sincronizado bit NULL,
    No_Entrada int NOT NULL,
    No_Tanque int NOT NULL,
    Qt_UnidadeDescarga real NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Entrada, No_Tanque)
);

CREATE TABLE DescontinuidadeEncerranteBico (
    Cd_Bico int NULL,
    Cd_CnpjEmpresaFezManutencaoBomba varchar(18) NULL,
    Cd_CpfTecnicoFezManutencaoBomba varchar(14) NULL,
    Cd_DescontinuidadeEncerranteBico int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Justificativa varchar(50) NULL,
    Ds_LacreBombaAplicado varchar(50) NULL,
    Ds_LacreBombaRemovido varchar(50) NULL,
    Ds_MedidaAdotadaParaCorrecao varchar(50) NULL,
    Ds_Motivo varchar(50) NULL,
    Dt_DescontinuidadeEncerranteBico datetime NULL,
    Ic_HouveSubstituicaoDaCPU bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_EmpresaFezManutencaoBomba varchar(30) NULL,
    No_ChecksumPAF int NULL,
    No_EncerranteAntesDescontinuidade decimal(18,4) NULL,
    No_EncerranteAposDescontinuidade decimal(18,4) NULL,
    No_SequenciaDeEncerranteAnterior int NULL,
    No_SequenciaDeEncerrantePosterior int NULL,
    Qt_VariacaoEncerrante float NULL,
    PRIMARY KEY (Cd_DescontinuidadeEncerranteBico, Cd_PessoaUsuaria)
);

CREATE TABLE DescontoFidelidadeAdministradora (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_DescontoFidelidadeAdministradora int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NULL,
    Dt_DescontoFidelidadeAdministradora datetime NULL,
    No_Status int NULL,
    Ds_IdentificacaoVenda varchar(200) NULL,
    Ds_CPFCliente varchar(11) NULL,
    Vl_Compra money NULL,
    Vl_Desconto money NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    Ds_JSon varchar(max) NULL,
    Ds_JSonConfirmacao varchar(max) NULL,
    Ds_IdentificacaoVendaConfirmacao varchar(200) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_DescontoFidelidadeAdministradora)
);

CREATE TABLE DescontoFidelidadeAdministradoraAbastecimento (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Abastecimento int NOT NULL,
    Cd_DescontoFidelidadeAdministradora int NULL,
    Vl_DescontoPorUnidade money NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Abastecimento)
);

CREATE TABLE DescontoFidelidadeAdministradoraNotaSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF tinyint NOT NULL,
    No_Nota int NOT NULL,
    Cd_DescontoFidelidadeAdministradora int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota)
);

CREATE TABLE Despesa (
    Cd_Despesa int NULL,
    Cd_Fornecedor int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SeqDespesa int NULL,
    Ds_Despesa varchar(60) NULL,
    Dt_Inclusao datetime NULL,
    Dt_Lancamento datetime NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    No_Despesa int NOT NULL,
    No_Nota int NULL,
    No_TipoDespesa int NULL,
    Vl_Total decimal(18,4) NULL,
    Cd_TipoDocumentoDespesa int NULL,
    Dt_Pagamento datetime NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Despesa)
);

CREATE TABLE Dispositivo (
    IdDispositivo int NOT NULL,
    DsSenha varchar(50) NULL,
    DsSerie varchar(50) NULL,
    IcEServidorBD bit NULL,
    NmDispositivo varchar(50) NULL,
    NmUsuario varchar(50) NULL,
    IdCliente int NULL,
    PRIMARY KEY (IdDispositivo)
);

CREATE TABLE DivergenciaCaixa (
    Cd_Caixa int NOT NULL,
    Cd_TipoDivergenciaCaixa int NOT NULL,
    Ds_Divergencia varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    Vl_Divergencia decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Caixa, Cd_TipoDivergenciaCaixa)
);

CREATE TABLE EAN13 (
    Cd_CodBarras varchar(14) NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_CodBarras, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ECF (
    Al_T01 decimal(18,4) NULL,
    Al_T02 decimal(18,4) NULL,
    Al_T03 decimal(18,4) NULL,
    Al_T04 decimal(18,4) NULL,
    Al_T05 decimal(18,4) NULL,
    Al_T06 decimal(18,4) NULL,
    Al_T07 decimal(18,4) NULL,
    Al_T08 decimal(18,4) NULL,
    Al_T09 decimal(18,4) NULL,
    Al_T10 decimal(18,4) NULL,
    Al_T11 decimal(18,4) NULL,
    Al_T12 decimal(18,4) NULL,
    Al_T13 decimal(18,4) NULL,
    Al_T14 decimal(18,4) NULL,
    Al_T15 decimal(18,4) NULL,
    Al_T16 decimal(18,4) NULL,
    Al_T17 decimal(18,4) NULL,
    Al_T18 decimal(18,4) NULL,
    Al_T19 decimal(18,4) NULL,
    Al_T20 decimal(18,4) NULL,
    Cd_ModeloECF int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_DataSWBasicoCriptografado varchar(50) NULL,
    Ds_DataUsuarioCriptografado varchar(50) NULL,
    Ds_FormaRecebimentoNotaCooperado varchar(30) NULL,
    Ds_FormaRecebimentoVendaACredito varchar(30) NULL,
    Ds_GTotalCriptografado varchar(50) NULL,
    Ds_MarcaECF varchar(15) NULL,
    Ds_MFAdicionalCriptografado varchar(50) NULL,
    Ds_ModeloECF varchar(20) NULL,
    Ds_TipoECF varchar(7) NULL,
    Ds_VersaoSoftwareBasicoCriptografado varchar(50) NULL,
    Dt_UltimoDiaAberto date NULL,
    Ic_EmitirComprovanteVinculadoVendasACredito bit NULL,
    Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito bit NULL,
    Ic_ImprimirNomeClienteFinalCFACredito bit NULL,
    Ic_ImprimirNomeCnpjEnderecoFinalCupom bit NULL,
    Ic_MonitorarReducaoZPendente bit NULL,
    Ic_Sincronizado bit NULL,
    No_ChecksumPAF int NULL,
    No_Impressora bigint NOT NULL,
    No_Serie varchar(100) NULL,
    No_TipoCalculoTotalItem int NULL,
    No_TipoMonitoramentoPoucoPapel int NULL,
    Tp_T01 int NULL,
    Tp_T02 int NULL,
    Tp_T03 int NULL,
    Tp_T04 int NULL,
    Tp_T05 int NULL,
    Tp_T06 int NULL,
    Tp_T07 int NULL,
    Tp_T08 int NULL,
    Tp_T09 int NULL,
    Tp_T10 int NULL,
    Tp_T11 int NULL,
    Tp_T12 int NULL,
    Tp_T13 int NULL,
    Tp_T14 int NULL,
    Tp_T15 int NULL,
    Tp_T16 int NULL,
    Tp_T17 int NULL,
    Tp_T18 int NULL,
    Tp_T19 int NULL,
    Tp_T20 int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Impressora)
);

CREATE TABLE ECFRegistro60Analitico (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_TipoRegistro varchar(4) NOT NULL,
    Ds_Transferiu varchar(1) NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Impressora int NOT NULL,
    Vl_Cancelamentos decimal(18,4) NULL,
    Vl_Descontos decimal(18,4) NULL,
    Vl_PorAliquota decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_TipoRegistro, Dt_Movimento, No_Impressora)
);

CREATE TABLE ECFRegistro60Mestre (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ModeloECF varchar(5) NULL,
    Ds_Transferiu varchar(1) NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CupomFiscalFinal int NULL,
    No_CupomFiscalInicial int NULL,
    No_Impressora int NOT NULL,
    No_ReinicioDaOperacao int NULL,
    Qt_ContReducoes int NULL,
    Vl_GTotalFinal decimal(18,4) NULL,
    Vl_GTotalInicial decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Movimento, No_Impressora)
);

CREATE TABLE Empenho (
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_IdentificadorEmpenhoNaVenda varchar(20) NULL,
    Ds_Observacao varchar(250) NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    Id_Empenho varchar(18) NOT NULL,
    No_Situacao int NULL,
    Vl_Total decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cliente, Cd_PessoaUsuaria, Id_Empenho)
);

CREATE TABLE EmpresaUsuaria (
    Cd_AtividadeEconomica varchar(15) NULL,
    Cd_BancoEmissaoBoleta int NULL,
    Cd_ContaContAcreFatura int NULL,
    Cd_ContaContDesFatura int NULL,
    Cd_ContaContJurosRecebidos int NULL,
    Cd_ContaGerencialEstoque varchar(20) NULL,
    Cd_ContaGerencialInadiplencia int NULL,
    Cd_ContaGerencialTaxaVendaComCartao int NULL,
    Cd_ContaPerdaEvaporacao int NULL,
    Cd_Crc varchar(15) NULL,
    Cd_FornecedorContador int NULL,
    Cd_FornecedorEscritorioContabilidade int NULL,
    Cd_GrupoClientePadrao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    No_OpcaoTributacaoReceitaFederal int NULL,
    Cd_TipoContaAReceberFaturamentoCartaFrete int NULL,
    Cd_TipoContaAReceberFaturamentoVale int NULL,
    Cd_TipoContaAReceberFaturamentoVendaCartao int NULL,
    Cd_TipoLanCCBancariaDeposito int NULL,
    Cd_TipoNfFaturamento int NULL,
    Cd_TipoRecebimentoChequeTroco int NULL,
    Ds_MensagemFatura varchar(200) NULL,
    Ds_MensagemPDV varchar(200) NULL,
    Ds_ObservacaoChequeEmitido varchar(50) NULL,
    Ds_PerfilSped varchar(1) NULL,
    Ds_ReceitaPadraoCofinsM605 varchar(6) NULL,
    Ds_ReceitaPadraoPisM205 varchar(6) NULL,
    Ds_TextoFinalCF varchar(200) NULL,
    Ds_TituloColunaResumoRecebimentosCaixa varchar(100) NULL,
    Dt_InicialContEstoque datetime NULL,
    Dt_InicioControleAtivoPassivoEmContaGerencial date NULL,
    Dt_UltimaRotinaDiaria datetime NULL,
    Dt_UltimoFechamento datetime NULL,
    Dt_UltimoFechamentoFiscal datetime NULL,
    Dt_UltimoVerificacaoAbastecimentoRemanescente date NULL,
    Fl_BloqAutCredito int NULL,
    Fl_CanCredito int NULL,
    Fl_CarCob1 int NULL,
    Fl_CarCob2 int NULL,
    Fl_CarCob3 int NULL,
    Fl_EmitirNfServicosDeCupom bit NULL,
    Fl_ImpNfFechamento bit NULL,
    Fl_ProAdmCobranca tinyint NULL,
    Fl_SempreConsultarCheque int NULL,
    Ic_AceitarChClienteCreditoADefinir bit NULL,
    Ic_AceitarChClienteNaoAutorizado bit NULL,
    Ic_AceitarChPreClienteNaoCadastrado bit NULL,
    Ic_AceitarClienteSemCpfOuCnpj bit NULL,
    Ic_AceitarEstoqueNegativoNoFechamentoFiscal bit NULL,
    Ic_AutoConciliarLancamentoCaixaGeralNaInclusao bit NULL,
    Ic_AvisarQuandoBaixarAbastAntesAberCaixa bit NULL,
    No_ModoSangriaEmAcertoAbastecimento int NULL,
    No_ModoEmissaoAutomaticaAbastecimentoPendente int NULL,
    Ic_BaixarAbastecimentosPafEcf bit NULL,
    Ic_BloquearVendaQuandoEstoqueForNegativo bit NULL,
    Ic_BucarClienteQuandoInformarPlaca bit NULL,
    Ic_ConcederBrindeSomente1VezParaVeiculoNoDia int NULL,
    Ic_ConfirmarAntesEmitirSegundaViaCupom bit NULL,
    Ic_ConfirmarDiferencaGtEcfEmCupons bit NULL,
    Ic_ControlarAtivoPassivoEmContaGerencial bit NULL,
    Ic_DetalharRecebimentosFechamentoCaixa bit NULL,
    Ic_EmitirNotaFiscalComValorLiquido bit NULL,
    Ic_EmpresaPagaComissao bit NULL,
    Ic_ExigidoPAFECF bit NULL,
    No_RegraEmissaoVendaCaixa int NULL,
    Ic_ExigirDigitacaoContasAPagarNotaEntrada bit NULL,
    Ic_ExigirDigitacaoContrapartidaDespesa bit NULL,
    Ic_ExigirHodometroNaVenda bit NULL,
    Ic_ExigirInclusaoDeDespesaCompraConsumo bit NULL,
    Ic_ExportaNotaConsumoPisCofins bit NULL,
    Ic_ExportarItemNfeModelo55DeFaturamentoParaSped bit NULL,
    Ic_FazerSangriaDeDinheiroPorLancamento bit NULL,
    Ic_FecharCaixaAposReducaoZ bit NULL,
    Ic_ForcarEanProdutoQuandoCadastrado bit NULL,
    Ic_ImprimirCFComPrecoLiquido bit NULL,
    Ic_IncluirSTNoRegistro54DoSintegra bit NULL,
    Ic_LancarInadiplenciaPerdidaNoFechamentoDiario bit NULL,
    Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro bit NULL,
    Ic_MostrarOpcaoLiberacaoBicoNoPDV bit NULL,
    Ic_MostrarVencimentoImpressaoCF bit NULL,
    Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno bit NULL,
    Ic_PermitidoAjustarRecebimentoPorValor bit NULL,
    Ic_PermitirAjusteEstoquePorInventario bit NULL,
    Ic_PermitirDataFuturaCaixaGeral bit NULL,
    Ic_PermitirDescontoCF bit NULL,
    Ic_PermitirDescontoItemCF bit NULL,
    Ic_PermitirGerarSintegraSemFechamentoDiario bit NULL,
    Ic_PermitirLancamentoContaAPagarSemContrapartida bit NULL,
    Ic_PermitirLancamentoManualCaixaGeral bit NULL,
    Ic_PermitirLancamentoManualContaBanco bit NULL,
    Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa bit NULL,
    Ic_PermitirTransferenciaAbastecimento bit NULL,
    Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_UtilizaCartaoIdentificarCliente bit NULL,
    Ic_UtilizaColetaDeSangria bit NULL,
    Ic_UtilizaTransferenciaEmbalagem bit NULL,
    Ic_VerificarCheckSumNoFechamento bit NULL,
    Ic_PermitirConciliacaoSeDiaFechado bit NULL,
    Ic_PerguntarEmitirReducaoZNoFechamentoCaixa bit NULL,
    Nm_MensagemBoleta varchar(50) NULL,
    No_ChecksumPAF int NULL,
    No_MetodoApropriacaoCreditoPisCofins int NULL,
    No_ModoControleVendaCartao int NULL,
    No_OpcaoGeracaoMFeMFDNaAberturaDoMes int NULL,
    No_RegimeEscrituracao int NULL,
    No_TipoDescontoPadraoCF int NULL,
    No_TipoImpressaoBoleta int NULL,
    No_TipoRegistroICMS int NULL,
    No_TipoRelatorioAnaliticoDoCaixa int NULL,
    No_TipoSpedPisCofins int NULL,
    No_TipoTelaInicialDeVendas int NULL,
    No_TipoTributacaoFederal int NULL,
    No_UltimoNsuDeNfe bigint NULL,
    Qt_BloqAutCredito int NULL,
    Qt_CanCredito int NULL,
    Qt_CaracterPesoBalanca int NULL,
    Qt_CaractersCodigoProdutoBalanca int NULL,
    Qt_CaracterValorTotalBalanca int NULL,
    Qt_CarCob1 int NULL,
    Qt_CarCob2 int NULL,
    Qt_CarCob3 int NULL,
    Qt_DiasAtrasoPermitirLibCredito int NULL,
    Qt_DiasCompensacaoChequeLimiteCredito int NULL,
    Qt_DiasConCobIns int NULL,
    Qt_DiasPermitidoAbrirCaixaAntigo int NULL,
    Qt_DiasPermitirMovimentoAposUltimoFechamento int NULL,
    Qt_DiasSemCobrarJuros int NULL,
    Qt_MaximaMostrarAbastecimentosPendentes int NULL,
    Qt_MaximaTransfEmbalagem int NULL,
    Qt_MaximoAbastecimentoPorCupom int NULL,
    Qt_ProAdmCobranca int NULL,
    Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica int NULL,
    Tx_Cofins decimal(18,4) NULL,
    Tx_ComissaoPadrao decimal(18,4) NULL,
    Tx_Iss decimal(18,4) NULL,
    Tx_MargemTransferenciaEmbalagemMaxima decimal(18,4) NULL,
    Tx_MargemTransferenciaEmbalagemMinima decimal(18,4) NULL,
    Tx_MaxPerdaSobra decimal(18,4) NULL,
    Tx_Mora decimal(18,4) NULL,
    Tx_Pis decimal(18,4) NULL,
    Vl_ChequeMaior decimal(18,4) NULL,
    Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta decimal(18,4) NULL,
    Vl_DespesaBoleta decimal(18,4) NULL,
    Vl_PadraoLimiteCreditoCliente decimal(18,4) NULL,
    No_ModoMostrarPendenciaNoAcertoAbastecimento int NULL,
    Ic_UtilizaFluxoDeCaixa bit NULL,
    Ic_ValidarFechamentoCartaoComCaixasNoFechamento bit NULL,
    Ds_RNTRC varchar(8) NULL,
    Ic_PermitirAlterarNotaFaturamento bit NULL,
    Ic_PermitirSomenteCaixaSequencial1 bit NULL,
    Ic_ExportarNotaDeEntradaSemCredito bit NULL,
    Ic_PermitirCupomAcertadoParaClienteBloqueado bit NULL,
    Cd_TipoApuracaoPisCofins int NULL,
    Ds_SerieCertificadoNfe varchar(100) NULL,
    Fl_ControlarLimiteCreditoVendaCheque bit NULL,
    No_ModoAjusteKardexComLmc int NULL,
    Ic_PermitirIncluirChequeTrocoNoTroco bit NULL,
    Ic_ExigirDataAbastecimentoIgualDataDoCaixa bit NULL,
    Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral bit NULL,
    Qt_AbastecimentoPorCupomEmEmissaoAutomatica int NULL,
    No_ModoCalcularAcumuloVeiculo int NULL,
    Cd_Produto int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao int NULL,
    [Fl_ProAdmCobrança] tinyint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE Emprestimo (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_ContaAReceber int NULL,
    Cd_Emprestimo int NOT NULL,
    Cd_Pessoa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Emprestimo datetime NULL,
    Dt_Vencimento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ContasAPagar int NULL,
    No_DestinoRecurso int NULL,
    No_LancamentoCaixaGeral int NULL,
    No_LanCcBancaria int NULL,
    No_Operacao int NULL,
    No_OrigemRecurso int NULL,
    Vl_Emprestimo decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Emprestimo, Cd_PessoaUsuaria)
);

CREATE TABLE Entregador (
    Cd_Entregador int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_Entregador, Cd_PessoaUsuaria)
);

CREATE TABLE ErroAndamentoFechamentoDiario (
    Cd_PessoaUsuaria int NOT NULL,
    No_Sequencia int NOT NULL,
    No_Erro int NOT NULL,
    Ds_Erro varchar(1024) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Sequencia, No_Erro)
);

CREATE TABLE EstadoCivil (
    Cd_EstadoCivil int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_EstadoCivil varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_EstadoCivil)
);

CREATE TABLE Estoque (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_TipoKardex int NOT NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Entradas decimal(18,4) NULL,
    Qt_EstoqueFinal decimal(18,4) NULL,
    Qt_EstoqueInicial decimal(18,4) NULL,
    Qt_Saidas decimal(18,4) NULL,
    Vl_CustoMedioEntrada decimal(18,4) NULL,
    Vl_CustoMedioFinal decimal(18,4) NULL,
    Vl_CustoMedioInicial decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Cd_TipoKardex, Dt_Movimento)
);

CREATE TABLE EstoqueAlmoxarifado (
    Cd_Almoxarifado int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Entradas decimal(18,4) NULL,
    Qt_EstoqueFinal decimal(18,4) NULL,
    Qt_EstoqueInicial decimal(18,4) NULL,
    Qt_Saidas decimal(18,4) NULL,
    PRIMARY KEY (Cd_Almoxarifado, Cd_PessoaUsuaria, Cd_Produto, Dt_Movimento)
);

CREATE TABLE EstoqueConsolidado (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Dt_Referencia datetime NOT NULL,
    No_ChecksumPAF int NULL,
    Qt_Estoque decimal(18,4) NULL,
    Vl_CustoMedio decimal(18,4) NULL,
    Vl_IcmsRecuperar decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Referencia)
);

CREATE TABLE EstoqueFisicoCombustivelPAF (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Referencia datetime NOT NULL,
    Ic_ImpressaoConcluida bit NULL,
    No_Tanque int NOT NULL,
    Qt_Estoque decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Referencia, No_Tanque)
);

CREATE TABLE EstoqueLMC (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_SisTubulacao int NULL,
    Ds_Tanque varchar(10) NULL,
    Dt_Lmc datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Tanque int NOT NULL,
    Qt_Estoque float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc, No_Tanque)
);

CREATE TABLE EstoquePV (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Funcionario int NOT NULL,
    No_Sequencial int NOT NULL,
    Dt_Abertura datetime NOT NULL,
    Cd_Produto int NOT NULL,
    Qt_Abertura decimal(18,4) NULL,
    Qt_Devolucao decimal(18,4) NULL,
    Qt_Entrada decimal(18,4) NULL,
    Qt_Fechamento decimal(18,4) NULL,
    Qt_TotalVenda decimal(18,4) NULL,
    Qt_VendaCF decimal(18,4) NULL,
    Qt_VendaCFCaixaControlado decimal(18,4) NULL,
    Qt_VendaNF decimal(18,4) NULL,
    Vl_Preco decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Cd_Funcionario, Cd_PessoaUsuaria, Cd_Produto, Dt_Abertura, No_Sequencial)
);

CREATE TABLE EstoqueSisTubulacao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NOT NULL,
    Dt_Estoque datetime NOT NULL,
    Fl_CalcFecDiario int NULL,
    Ic_Sincronizado bit NULL,
    Qt_Entradas float NULL,
    Qt_Estoque float NULL,
    Qt_EstoqueAnt float NULL,
    Qt_Perdas float NULL,
    Qt_Saidas float NULL,
    Qt_Sobras float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SisTubulacao, Dt_Estoque)
);

CREATE TABLE EventoFolhaDePagamento (
    Cd_ContaGerencial int NULL,
    Cd_EventoFolhaDePagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_EventoFolhaDePagamento varchar(50) NULL,
    No_TipoEventoFolhaDePagamento int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_EventoFolhaDePagamento, Cd_PessoaUsuaria)
);

CREATE TABLE EventoFolhaDePagamentoFuncionario (
    Cd_ContaAReceber int NULL,
    Cd_ContaGerencial int NULL,
    Cd_EventoFolhaDePagamento int NOT NULL,
    Cd_FolhaDePagamento int NOT NULL,
    Cd_Funcionario int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Recebimento int NULL,
    Vl_Evento decimal(18,4) NULL,
    No_ItemDespesa int NULL,
    Cd_SeqDespesa int NULL,
    Vl_Sistema money NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_EventoFolhaDePagamento, Cd_FolhaDePagamento, Cd_Funcionario, Cd_PessoaUsuaria)
);

CREATE TABLE EventoNFe (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ChaveNfe varchar(44) NULL,
    Ds_CnpjOuCpf varchar(18) NULL,
    Ds_Evento varchar(60) NULL,
    Ds_Protocolo varchar(15) NULL,
    Hr_Autorizacao datetime NULL,
    Hr_Evento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Nsu bigint NOT NULL,
    No_SequenciaEvento int NULL,
    No_TipoEvento int NULL,
    No_VersaoLeiaute decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    No_Nota int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Nsu)
);

CREATE TABLE ExtratoEletronicoCartaoEDI (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Autorizacao varchar(10) NULL,
    No_Transacao bigint NULL,
    Ds_MotivoRejeicao varchar(100) NULL,
    Ds_NumeroCartao varchar(20) NULL,
    Ds_Terminal varchar(8) NULL,
    Ds_TipoCaptura varchar(20) NULL,
    Dt_CapturaTransacao datetime NULL,
    Dt_ComprovanteVenda datetime NULL,
    Dt_EmissaoArquivo datetime NULL,
    Dt_ResumoVenda datetime NULL,
    Id_LancamentoEDI int NOT NULL,
    Id_ResumoEletronicoCartaoEDI int NOT NULL,
    Vl_ComprovanteVenda decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_Liquido decimal(18,4) NULL,
    Ic_Duplicado bit NULL,
    Ic_Sincronizado bit NULL,
    Ds_TipoResumoVenda varchar(50) NULL,
    Dt_Credito datetime NULL,
    Dt_CreditoParcela date NULL,
    Hr_FinalImportacao datetime NULL,
    Hr_InicioImportacao datetime NULL,
    Id_AdministradoraCartao int NULL,
    Id_Bandeira int NULL,
    Id_ComprovanteVenda bigint NULL,
    Nm_AdministradoraCartao varchar(50) NULL,
    Nm_Bandeira varchar(25) NULL,
    No_Agencia bigint NULL,
    No_Banco bigint NULL,
    No_Conta bigint NULL,
    No_Estabelecimento bigint NULL,
    No_LanCcBancaria int NULL,
    No_Parcela int NULL,
    No_ResumoDeVenda bigint NULL,
    No_SequenciaArquivo int NULL,
    No_TipoResumoVenda bigint NULL,
    Tx_Comissao decimal(18,4) NULL,
    Tx_Garantia decimal(18,4) NULL,
    Vl_DescontoParcela decimal(18,4) NULL,
    Vl_LiquidoParcela decimal(18,4) NULL,
    Vl_Parcela decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Id_LancamentoEDI, Id_ResumoEletronicoCartaoEDI)
);

CREATE TABLE ExtratoOFX (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ExtratoOFX bigint NOT NULL,
    Cd_Banco smallint NULL,
    Cd_Agencia smallint NULL,
    Cd_Conta int NULL,
    Ds_TipoTransacao varchar(15) NULL,
    Dt_Transacao datetime NULL,
    Vl_Transacao decimal(10,2) NULL,
    Ds_IdentificacaoTransacao varchar(150) NULL,
    No_Documento bigint NULL,
    Ds_Historico varchar(200) NULL,
    Cd_ConciliacaoOFX bigint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ExtratoOFX)
);

CREATE TABLE ExtratoTEF (
    Cd_ExtratoTef bigint NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_TefHouse int NULL,
    Ds_Autorizacao varchar(20) NULL,
    Ds_EstadoTransacao varchar(50) NULL,
    Ds_Loja varchar(20) NULL,
    Ds_ModoEntrada varchar(20) NULL,
    Ds_NumeroCartao varchar(20) NULL,
    Ds_PDV varchar(20) NULL,
    Ds_TipoCartao varchar(20) NULL,
    Ds_TipoProduto varchar(20) NULL,
    Dt_DocumentoFiscal datetime NULL,
    Dt_Transacao datetime NULL,
    Ic_Duplicado bit NULL,
    Nm_Bandeira varchar(25) NULL,
    Nm_Rede varchar(30) NULL,
    No_DocumentoFiscal bigint NULL,
    No_Estabelecimento bigint NULL,
    No_Parcela int NULL,
    No_TransacaoAdquirente bigint NULL,
    No_TransacaoTefHouse bigint NULL,
    Vl_Saque decimal(18,4) NULL,
    Vl_Transacao decimal(18,4) NULL,
    DsAutorizacao varchar(20) NULL,
    DsEstadoTransacao varchar(50) NULL,
    DsLoja varchar(20) NULL,
    DsModoEntrada varchar(20) NULL,
    DsNumeroCartao varchar(20) NULL,
    DsPDV varchar(20) NULL,
    DsTipoCartao varchar(20) NULL,
    DsTipoProduto varchar(20) NULL,
    DtDocumentoFiscal datetime NULL,
    DtTransacao datetime NULL,
    IcDuplicado bit NULL,
    IdExtratoTef bigint NULL,
    IdTefHouse int NULL,
    NmBandeira varchar(25) NULL,
    NmRede varchar(30) NULL,
    NoDocumentoFiscal bigint NULL,
    NoEstabelecimento bigint NULL,
    NoParcela int NULL,
    NoTransacaoAdquirente bigint NULL,
    NoTransacaoTefHouse bigint NULL,
    VlSaque decimal(18,4) NULL,
    VlTransacao decimal(18,4) NULL
);

CREATE TABLE FabricanteBomba (
    Cd_FabricanteBomba int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_FabricanteBomba varchar(60) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_FabricanteBomba)
);

CREATE TABLE FaturamentoCartoes (
    Cd_ContaAReceber int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Despesa int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaAReceber, Cd_PessoaUsuaria)
);

CREATE TABLE FecDiario (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Resultado varchar(max) NULL,
    Dt_FecDiario datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    Vl_AcrFat decimal(18,4) NULL,
    Vl_CobDig decimal(18,4) NULL,
    Vl_CobFat decimal(18,4) NULL,
    Vl_CupomDig decimal(18,4) NULL,
    Vl_CupomFat decimal(18,4) NULL,
    Vl_DesFat decimal(18,4) NULL,
    Vl_InsRecDia decimal(18,4) NULL,
    Vl_JurosRec decimal(18,4) NULL,
    Vl_NovInsDia decimal(18,4) NULL,
    Vl_PagCob decimal(18,4) NULL,
    Vl_ProvInsDia decimal(18,4) NULL,
    Vl_SalAntCob decimal(18,4) NULL,
    Vl_SalAntCupom decimal(18,4) NULL,
    Vl_SalAntProIns decimal(18,4) NULL,
    Vl_SalAtuProIns decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_FecDiario)
);

CREATE TABLE FechamentoCartao (
    Cd_AdministradoraCartao int NULL,
    Cd_FechamentoCartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_FechamentoCartao date NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_FechamentoCartao, Cd_PessoaUsuaria)
);

CREATE TABLE FechamentoCartaoBandeira (
    Cd_BandeiraCartao int NOT NULL,
    Cd_FechamentoCartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Vl_Venda decimal(18,4) NULL,
    PRIMARY KEY (Cd_BandeiraCartao, Cd_FechamentoCartao, Cd_PessoaUsuaria)
);

CREATE TABLE FechamentoDiario (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_FechamentoFiscal datetime NULL,
    Dt_FechamentoGerencial datetime NULL,
    Dt_FechamentoCaixa datetime NULL,
    Dt_UltimaEdicao datetime NULL,
    Cd_UsuarioUltimaEdicao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE Feriado (
    Ds_Feriado varchar(30) NULL,
    Dt_Feriado datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Dt_Feriado)
);

-- FiltroRelatorio's columns in the order 1603's INSERT INTO FiltroRelatorio SELECT (no column list) fills them.
CREATE TABLE FiltroRelatorio (
    Cd_FiltroRelatorio int NOT NULL,
    Nm_FiltroRelatorio varchar(50) NULL,
    Ds_FiltroRelatorio varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_FiltroRelatorio)
);

CREATE TABLE FolhaDePagamento (
    Cd_FolhaDePagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_FolhaDePagamento varchar(60) NULL,
    Ic_Concluido bit NULL,
    Ic_Sincronizado bit NULL,
    No_AnoReferencia int NULL,
    No_Despesa int NULL,
    No_MesReferencia int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_FolhaDePagamento, Cd_PessoaUsuaria)
);

CREATE TABLE FolhaDePagamentoFuncionario (
    Cd_FolhaDePagamento int NOT NULL,
    Cd_Funcionario int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Vale int NULL,
    Ic_Sincronizado bit NULL,
    No_ContasAPagar int NULL,
    Vl_ContaRecebida decimal(18,4) NULL,
    Vl_Descontos decimal(18,4) NULL,
    Vl_Salario decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    Cd_TipoDocumentoDespesa int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_FolhaDePagamento, Cd_Funcionario, Cd_PessoaUsuaria)
);

CREATE TABLE FonteIncidenciaImposto (
    Cd_FonteIncidenciaImposto int NOT NULL,
    Nm_FonteIncidenciaImposto varchar(40) NULL,
    Ds_Referencia varchar(20) NULL,
    No_Prioridade int NULL,
    PRIMARY KEY (Cd_FonteIncidenciaImposto)
);

CREATE TABLE Fornecedor (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_Fornecedor int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_EMail varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    Nm_Observacao varchar(30) NULL,
    PRIMARY KEY (Cd_Fornecedor, Cd_PessoaUsuaria)
);

CREATE TABLE Funcao (
    Cd_Funcao int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Funcao varchar(40) NULL,
    Tx_AdicionalPericulosidade decimal(18,4) NULL,
    Vl_Salario decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Funcao)
);

CREATE TABLE Funcionario (
    Cd_Banco int NULL,
    Cd_Agencia varchar(10) NULL,
    Dv_Agencia int NULL,
    Cd_Conta varchar(20) NULL,
    Dv_Conta int NULL,
    Cd_CidadeNaturalidade int NULL,
    Cd_Funcao int NULL,
    Cd_Funcionario int NOT NULL,
    Cd_HorarioTrabalho int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoEstadoCivil int NULL,
    Cd_UFNaturalidade varchar(2) NULL,
    Dt_Admissao datetime NULL,
    Dt_Demissao datetime NULL,
    Fl_PermitirDigNumCracha int NULL,
    Ic_Sincronizado bit NULL,
    Nm_CatCNH varchar(5) NULL,
    Nm_CategoriaCertAlistamento varchar(8) NULL,
    Nm_CertAlistamento varchar(25) NULL,
    Nm_CNH varchar(25) NULL,
    Nm_Conjuge varchar(45) NULL,
    Nm_CTPS varchar(10) NULL,
    Nm_SerieCertAlistamento varchar(8) NULL,
    Nm_SerieCTPS varchar(10) NULL,
    No_PisPasep varchar(11) NULL,
    No_SecaoEleitoral varchar(4) NULL,
    No_TituloEleitor varchar(13) NULL,
    No_ZonaEleitoral varchar(3) NULL,
    Qt_DepMenor14Anos int NULL,
    Qt_HorasBancoHoras int NULL,
    Tp_GrauInstrucao int NULL,
    Tp_Nacionalidade int NULL,
    Tp_OptanteValeTransporte int NULL,
    Tp_Sexo int NULL,
    No_Cor int NULL,
    PRIMARY KEY (Cd_Funcionario, Cd_PessoaUsuaria)
);

CREATE TABLE GradeComissao (
    Cd_Funcao int NOT NULL,
    Cd_GrupoCliente int NOT NULL,
    Cd_GrupoProduto int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Tx_Comissao decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Funcao, Cd_GrupoCliente, Cd_GrupoProduto, Cd_PessoaUsuaria)
);

CREATE TABLE GrauInstrucao (
    Cd_GrauInstrucao int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrauInstrucao varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrauInstrucao)
);

CREATE TABLE GrupoCliente (
    Cd_GrupoCliente int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoCliente varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoCliente)
);

CREATE TABLE GrupoContaAReceber (
    Cd_GrupoContaAReceber int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoContaAReceber varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoContaAReceber)
);

CREATE TABLE GrupoContaDRE (
    Cd_GrupoContaDRE int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoContaDRE varchar(100) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoContaDRE, Cd_PessoaUsuaria)
);

CREATE TABLE GrupoNBM (
    Cd_GrupoNBM int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoNBM varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoNBM)
);

CREATE TABLE GrupoProduto (
    Cd_GrupoProduto int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoProduto varchar(30) NULL,
    Tx_Despesa decimal(18,4) NULL,
    Tx_Margem decimal(18,4) NULL,
    Vl_Despesa decimal(18,4) NULL,
    Im_GrupoProduto varbinary(max) NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoProduto)
);

CREATE TABLE GrupoProdutoTef (
    Cd_GrupoProdutoTef int NOT NULL,
    Nm_GrupoProdutoTef varchar(50) NULL,
    PRIMARY KEY (Cd_GrupoProdutoTef)
);

CREATE TABLE GrupoTipoRecebimento (
    Cd_GrupoTipoRecebimento int NOT NULL,
    Ds_GrupoTipoRecebimento varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoTipoRecebimento)
);

CREATE TABLE GrupoTributacaoPIS (
    Cd_GrupoTributacaoPIS int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_GrupoTributacaoPIS varchar(100) NULL,
    No_CstEntrada int NULL,
    No_CstSaida int NULL,
    No_NaturezaReceita int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_GrupoTributacaoPIS)
);

CREATE TABLE GrupoUsuario (
    IdGrupoUsuario int NOT NULL,
    ClienteAlterar bit NULL,
    ClienteConsultar bit NULL,
    ClienteExcluir bit NULL,
    ClienteIncluir bit NULL,
    ComputadorAlterar bit NULL,
    ComputadorConsultar bit NULL,
    ComputadorExcluir bit NULL,
    ComputadorIncluir bit NULL,
    ConexaoAlterar bit NULL,
    ConexaoConsultar bit NULL,
    ConexaoExcluir bit NULL,
    ConexaoIncluir bit NULL,
    IcUsuarioAlterar bit NULL,
    IcUsuarioConsultar bit NULL,
    IcUsuarioExcluir bit NULL,
    IcUsuarioIncluir bit NULL,
    ModuloSistemaAlterar bit NULL,
    ModuloSistemaConsultar bit NULL,
    ModuloSistemaExcluir bit NULL,
    ModuloSistemaIncluir bit NULL,
    MonitoramentoAlterar bit NULL,
    MonitoramentoConsultar bit NULL,
    MonitoramentoExcluir bit NULL,
    MonitoramentoIncluir bit NULL,
    NmGrupoUsuario varchar(50) NULL,
    UsuarioClienteAlterar bit NULL,
    UsuarioClienteConsultar bit NULL,
    UsuarioClienteExcluir bit NULL,
    UsuarioClienteIncluir bit NULL,
    PRIMARY KEY (IdGrupoUsuario)
);

CREATE TABLE Haver (
    Cd_Haver int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Haver varchar(200) NULL,
    Dt_Haver datetime NULL,
    Ic_HaverLiquidado int NULL,
    Ic_Sincronizado bit NULL,
    No_RecebimentoEmitido int NULL,
    No_RecebimentoRecebido int NULL,
    Vl_Haver decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Haver, Cd_PessoaUsuaria)
);

CREATE TABLE HistoricoChequeTroco (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_HistoricoChequeTroco varchar(200) NULL,
    Dt_HistoricoChequeTroco datetime NULL,
    Ic_Sincronizado bit NULL,
    No_HistoricoChequeTroco int NULL,
    No_LanCcBancaria int NOT NULL,
    No_SequenciaHistoricoChequeTroco int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LanCcBancaria, No_SequenciaHistoricoChequeTroco)
);

CREATE TABLE HistoricoPessoa (
    Cd_Bairro int NULL,
    Cd_BairroCob int NULL,
    Cd_CgcCpf varchar(18) NULL,
    Cd_Cidade int NULL,
    Cd_CidadeCob int NULL,
    Cd_Ep varchar(9) NULL,
    Cd_EpCob varchar(9) NULL,
    Cd_IEstRg varchar(25) NULL,
    Cd_IMunicipal varchar(14) NULL,
    Cd_Pessoa int NULL,
    Cd_Telefone varchar(59) NULL,
    Cd_TipoLogradouro int NULL,
    Cd_UF int NULL,
    Cd_UfCob int NULL,
    Ds_Complemento varchar(60) NULL,
    Ds_ComplementoCob varchar(60) NULL,
    Dt_Alteracao datetime NULL,
    Dt_FundNasc datetime NULL,
    Dt_Inclusao datetime NULL,
    Fl_IssRetido bit NULL,
    Nm_Fantasia varchar(45) NULL,
    Nm_Filiacao varchar(60) NULL,
    Nm_Logradouro varchar(100) NULL,
    Nm_Pessoa varchar(100) NULL,
    No_Imovel int NULL,
    No_ImovelCob int NULL,
    No_TipoPessoa int NULL,
    Cd_Logradouro int NULL,
    Cd_TipoLogradouroCob int NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE HistoricoProduto (
    Cd_PessoaUsuaria int NULL,
    Cd_Produto int NULL,
    Dt_FimAlteracao datetime NULL,
    Dt_InicioAlteracao datetime NULL,
    Nm_Produto varchar(40) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE HorarioTrabalho (
    Cd_HorarioTrabalho int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Hr_Final_AI datetime NULL,
    Hr_Final_DI datetime NULL,
    Hr_Inicial_AI datetime NULL,
    Hr_Inicial_DI datetime NULL,
    Ic_Sincronizado bit NULL,
    Qt_DivisaoDaJornadaDiaria int NULL,
    Qt_MinutosIntervaloDiluido int NULL,
    Qt_MinutosPermanenciaEmpresa int NULL,
    Qt_MinutosTrabalhado int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_HorarioTrabalho, Cd_PessoaUsuaria)
);

CREATE TABLE IcmsStDoEstoque (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Dt_Movimento datetime NOT NULL,
    Cd_TipoKardex int NOT NULL,
    Vl_IcmsStInicialPorUnidade decimal(15,6) NULL,
    Vl_IcmsStEntradaPorUnidade decimal(15,6) NULL,
    Vl_IcmsStFinalPorUnidade decimal(15,6) NULL,
    Qt_UnidadeVendida decimal(12,3) NULL,
    Vl_TotalVendido money NULL,
    Qt_Compras decimal(15,3) NULL,
    Vl_UnitarioInicialSemIcmsSt decimal(15,6) NULL,
    Vl_UnitarioEntradaSemIcmsSt decimal(15,6) NULL,
    Vl_UnitarioFinalSemIcmsSt decimal(15,6) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Movimento, Cd_TipoKardex)
);

CREATE TABLE IcmsStDoKardex (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Kardex int NOT NULL,
    Vl_BaseCalculoIcmsST decimal(15,6) NULL,
    Tx_AliquotaIcmsST decimal(5,2) NULL,
    Vl_IcmsST decimal(15,6) NULL,
    Vl_IcmsSTPorUnidade decimal(15,6) NULL,
    Vl_UnitarioSemIcmsSt decimal(15,6) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Kardex)
);

CREATE TABLE IdentificacaoDoCliente (
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Id_CampoExtraCF varchar(50) NOT NULL,
    Nm_IdentificacaoDoCliente varchar(60) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cliente, Cd_PessoaUsuaria, Id_CampoExtraCF)
);

CREATE TABLE IdentificacaoECF (
    Cd_MarcaECF int NOT NULL,
    Cd_Modelo int NOT NULL,
    Cd_Versao int NOT NULL,
    Ds_MarcaECF varchar(20) NULL,
    Ds_ModeloECF varchar(20) NULL,
    Ds_TipoECF varchar(7) NULL,
    Ds_VersaoSoftwareBasicoECF varchar(20) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_MarcaECF, Cd_Modelo, Cd_Versao)
);

CREATE TABLE ImportacaoXML (
    Cd_PessoaRemetente int NULL,
    Cd_PessoaTransportador int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ChaveNfe varchar(44) NOT NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Nota int NULL,
    Vl_Total decimal(18,4) NULL,
    Ic_CorrigirBairroRemetente bit NULL,
    Ic_CorrigirBairroTransportador bit NULL,
    Ic_CorrigirCepRemetente bit NULL,
    Ic_CorrigirCepTransportador bit NULL,
    Ic_CorrigirCidadeRemetente bit NULL,
    Ic_CorrigirCidadeTransportador bit NULL,
    Ic_CorrigirEnderecoRemetente bit NULL,
    Ic_CorrigirEnderecoTransportador bit NULL,
    Ic_CorrigirIERemetente bit NULL,
    Ic_CorrigirIETransportador bit NULL,
    Ic_CorrigirRazaoSocialRemetente bit NULL,
    Ic_CorrigirRazaoSocialTransportador bit NULL,
    Ic_CorrigirTelefoneRemetente bit NULL,
    Ic_CorrigirTelefoneTransportador bit NULL,
    Ic_CorrigirUFRemetente bit NULL,
    Ic_CorrigirUFTransportador bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_ChaveNfe)
);

CREATE TABLE Imposto (
    Cd_PessoaUsuaria int NULL,
    Cd_ReceitaParaFisco varchar(50) NULL,
    Cd_TipoImposto int NULL,
    No_DiaVencimento int NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE ImportacaoXMLItem (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ChaveNfe varchar(44) NOT NULL,
    No_Item int NOT NULL,
    Cd_Produto int NULL,
    Cd_ProdutoFornecedor varchar(50) NULL,
    Cd_Cfop int NULL,
    Cd_Operacao int NULL,
    Tx_Conversao decimal(18,4) NULL,
    Tx_Icms decimal(18,4) NULL,
    Vl_BCIcms decimal(18,4) NULL,
    Vl_PrecoVenda decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_ChaveNfe, No_Item)
);

CREATE TABLE ImpostoFecombustiveis (
    Cd_UF int NOT NULL,
    Cd_ProdutoANP int NOT NULL,
    Vl_FederalSeProdutoNacional money NULL,
    Vl_EstadualSeProdutoNacional money NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_UF, Cd_ProdutoANP)
);

CREATE TABLE ImpostoIBPT (
    Cd_NCM int NOT NULL,
    Cd_UF int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Ex int NOT NULL,
    No_Tipo int NOT NULL,
    Tx_AliquotaEstadual decimal(18,4) NULL,
    Tx_AliquotaFederalSeProdutoImportado decimal(18,4) NULL,
    Tx_AliquotaFederalSeProdutoNacional decimal(18,4) NULL,
    Tx_AliquotaMunicipal decimal(18,4) NULL,
    Cd_ImpostoIBPT int NULL,
    codigo varchar(50) NULL,
    estadual decimal(18,4) NULL,
    ex int NULL,
    importadosfederal decimal(18,4) NULL,
    municipal decimal(18,4) NULL,
    nacionalfederal decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    No_Tabela int NULL,
    tipo int NULL,
    Tx_AliquotaImportacao decimal(18,4) NULL,
    Tx_AliquotaNacional decimal(18,4) NULL,
    vigenciafim datetime NULL,
    vigenciainicio datetime NULL,
    PRIMARY KEY (Cd_NCM, Cd_UF, No_Ex, No_Tipo)
);

CREATE TABLE InsumoProducao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_ProdutoInsumo int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Cd_ProdutoInsumo)
);

CREATE TABLE Integracao (
    Ds_Chave varchar(50) NULL,
    Ds_Evento varchar(2) NULL,
    Hr_Sincronizacao datetime NULL,
    Id_Integracao int NOT NULL,
    Nm_Tabela varchar(100) NULL,
    PRIMARY KEY (Id_Integracao)
);

CREATE TABLE InventarioDeEstoque (
    Cd_InventarioDeEstoque int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Hr_Geracao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Andamento int NULL,
    Ds_InventarioDeEstoque varchar(100) NULL,
    Cd_FuncionarioContagem int NULL,
    Cd_FuncionarioAjuste int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_InventarioDeEstoque, Cd_PessoaUsuaria)
);

CREATE TABLE ItemComboProduto (
    Cd_ComboProduto int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ComboProduto, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ItemCupomFiscal (
    Cd_Abastecimento int NULL,
    Cd_Bico int NULL,
    Cd_CFOP varchar(4) NULL,
    Cd_CompCFOP varchar(2) NULL,
    Cd_Kardex int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_PonVen int NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Cd_Unidade varchar(2) NULL,
    Dt_Emissao datetime NOT NULL,
    Ic_Excluido bit NULL,
    Ic_Sincronizado bit NULL,
    No_ChecksumPAF int NULL,
    No_CstPisCofins int NULL,
    No_CupomFiscal bigint NOT NULL,
    No_Impressora bigint NOT NULL,
    No_Item bigint NOT NULL,
    No_NaturezaReceita int NULL,
    No_SitTributaria varchar(3) NULL,
    No_TribIcms varchar(1) NULL,
    Qt_KmPorLitro decimal(18,4) NULL,
    Qt_Unidade float NULL,
    Qt_UnidadeECF decimal(18,4) NULL,
    Tx_AliquotaEstadual decimal(18,4) NULL,
    Tx_AliquotaFederal decimal(18,4) NULL,
    Tx_AliquotaMunicipal decimal(18,4) NULL,
    Tx_BaseCalculo real NULL,
    Tx_Icms real NULL,
    Tx_Iss decimal(18,4) NULL,
    Vl_AltAut decimal(18,4) NULL,
    Vl_AltDig decimal(18,4) NULL,
    Vl_AltFinalCupom decimal(18,4) NULL,
    Vl_BCCofins decimal(18,4) NULL,
    Vl_BCPis decimal(18,4) NULL,
    Vl_ComissaoVendedor decimal(18,4) NULL,
    Vl_UnitTabela decimal(18,4) NULL,
    Vl_UnitVenda decimal(18,4) NULL,
    Cd_ProdutoItem int NULL,
    No_Entrada int NULL,
    Vl_TotalAltFinalCupom decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Emissao, No_CupomFiscal, No_Impressora, No_Item)
);

CREATE TABLE ItemDespesa (
    Cd_CentroDeResultado int NULL,
    Cd_ContaGerencial int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SeqDespesa int NOT NULL,
    Nm_HistoricoComplementar varchar(200) NULL,
    No_ItemDespesa int NOT NULL,
    Vl_Lancamento decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SeqDespesa, No_ItemDespesa)
);

CREATE TABLE ItemEmpenho (
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Ic_Sincronizado bit NULL,
    Id_Empenho varchar(18) NOT NULL,
    No_Item int NOT NULL,
    Qt_Unidade float NULL,
    Vl_Unitario decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cliente, Cd_PessoaUsuaria, Id_Empenho, No_Item)
);

CREATE TABLE ItemInsumoProducao (
    Cd_Kardex int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProducaoProduto int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_ProdutoProduzido int NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProducaoProduto, Cd_Produto)
);

CREATE TABLE ItemNotaEntrada (
    Cd_Cfop int NULL,
    Cd_CfopItem varchar(4) NULL,
    Cd_Kardex int NULL,
    Cd_Operacao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoItem int NULL,
    Ic_Sincronizado bit NULL,
    No_CstPisCofins int NULL,
    No_Entrada int NOT NULL,
    No_Item int NOT NULL,
    No_NaturezaReceita int NULL,
    No_SitTributaria varchar(4) NULL,
    Qt_UnidadeItem float NULL,
    Tx_DescontoItem decimal(18,4) NULL,
    Tx_Icms decimal(18,4) NULL,
    Tx_IcmsRegistroEntrada decimal(18,4) NULL,
    Tx_IPI decimal(18,4) NULL,
    Vl_BaseCalculoIcms decimal(18,4) NULL,
    Vl_BaseCalculoICMSRegistroEntrada decimal(18,4) NULL,
    Vl_BaseCalculoIcmsSt decimal(18,4) NULL,
    Vl_BaseCalculoIcmsStAnterior decimal(18,4) NULL,
    Vl_BCCofins decimal(18,4) NULL,
    Vl_BCPis decimal(18,4) NULL,
    Vl_CredIcms float NULL,
    Vl_DescontoItem decimal(18,4) NULL,
    Vl_Despesas float NULL,
    Vl_DespesaTotal decimal(18,4) NULL,
    Vl_Frete float NULL,
    Vl_IcmsStAnterior decimal(18,4) NULL,
    Vl_IcmsSTItem float NULL,
    Vl_IpiItem float NULL,
    Vl_IsentasOuNaoTributadaRegistroEntrada decimal(18,4) NULL,
    Vl_OutrasRegistroEntrada decimal(18,4) NULL,
    Vl_RateioAcrescimoGeral float NULL,
    Vl_RateioDescontoGeral float NULL,
    Vl_TotalItem decimal(18,4) NULL,
    Vl_UnitFinal float NULL,
    Vl_UnitNota float NULL,
    Vl_BCFCPSTItem decimal(18,4) NULL,
    Tx_FCPSTItem decimal(18,4) NULL,
    Vl_FCPSTItem decimal(18,4) NULL,
    Tx_DiferencaAliquotaIcms decimal(18,4) NULL,
    Vl_OutrasDiferencaAliquota decimal(18,4) NULL,
    Vl_BaseCalculoDiferencaAliquotaICMS decimal(18,4) NULL,
    Cd_TipoNF int NULL,
    No_CheckSumPAF int NULL,
    No_Nota bigint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Entrada, No_Item)
);

CREATE TABLE ItemNotaSaida (
    Cd_Abastecimento int NULL,
    Cd_CfopItem varchar(4) NULL,
    Cd_CompCFOP varchar(2) NULL,
    Cd_Kardex int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_TipoNF int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ChecksumPAF int NULL,
    No_CstPisCofins int NULL,
    No_Item bigint NOT NULL,
    No_NaturezaReceita int NULL,
    No_Nota bigint NOT NULL,
    No_SitTributaria varchar(4) NULL,
    No_TribIcms varchar(1) NULL,
    Qt_Unidade decimal(18,4) NULL,
    Tx_AliquotaEstadual decimal(18,4) NULL,
    Tx_AliquotaFederal decimal(18,4) NULL,
    Tx_AliquotaMunicipal decimal(18,4) NULL,
    Tx_BaseCalculo real NULL,
    Tx_Icms real NULL,
    Tx_IPIItem decimal(18,4) NULL,
    Vl_AcrescimoItem decimal(18,4) NULL,
    Vl_BaseCalculoIcmsStAnterior decimal(18,4) NULL,
    Vl_BCCofins decimal(18,4) NULL,
    Vl_BCIcmsItem decimal(18,4) NULL,
    Vl_BCIcmsSTItem decimal(18,4) NULL,
    Vl_BCPis decimal(18,4) NULL,
    Vl_DescontoItem decimal(18,4) NULL,
    Vl_IcmsItem decimal(18,4) NULL,
    Vl_IcmsStAnterior decimal(18,4) NULL,
    Vl_IcmsSTItem decimal(18,4) NULL,
    Vl_IPIItem decimal(18,4) NULL,
    Vl_OutrasDespesasItem decimal(18,4) NULL,
    Vl_UnitTabela decimal(18,4) NULL,
    Vl_UnitVenda decimal(18,4) NULL,
    Ds_Observacao varchar(500) NULL,
    Vl_Comissao money NULL,
    Cd_TipoNFFaturamento tinyint NULL,
    No_NotaFaturamento int NULL,
    Vl_FederalSeProdutoNacional money NULL,
    Vl_EstadualSeProdutoNacional money NULL,
    Cd_FonteIncidenciaImposto int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Dt_Emissao datetime NULL,
    Ic_Excluido bit NULL,
    No_CupomFiscal bigint NULL,
    No_Impressora bigint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF, No_Item, No_Nota)
);

CREATE TABLE ItemProduzido (
    Cd_Kardex int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProducaoProduto int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProducaoProduto, Cd_Produto)
);

CREATE TABLE ItemReceita (
    Cd_CentroDeResultado int NULL,
    Cd_ContaGerencial int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SeqReceita int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_HistoricoComplementar varchar(200) NULL,
    No_ItemReceita int NOT NULL,
    Vl_Lancamento decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SeqReceita, No_ItemReceita)
);

CREATE TABLE ItemTransfEmbalagem (
    Cd_KardexBaixa int NULL,
    Cd_KardexEntrada int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoBaixa int NULL,
    Cd_ProdutoEntrada int NULL,
    Ic_Sincronizado bit NULL,
    No_Transferencia int NOT NULL,
    Qt_UnidadeBaixa float NULL,
    Qt_UnidadeEntrada float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Transferencia)
);

CREATE TABLE ItemTransferenciaAlmoxarifado (
    Cd_KardexEntrada int NULL,
    Cd_KardexSaida int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_TransferenciaAlmoxarifado int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ItemTransferenciaAlmoxarifado int NOT NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TransferenciaAlmoxarifado, No_ItemTransferenciaAlmoxarifado)
);

CREATE TABLE Kardex (
    Cd_Almoxarifado int NULL,
    Cd_Kardex int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Cd_TipoKardex int NULL,
    Cd_TipoMovimentoKardex int NULL,
    Dt_Movimento date NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    Vl_Unitario decimal(18,4) NULL,
    Dt_Emissao date NULL,
    No_ChecksumPAF int NULL,
    No_Tipo int NULL,
    Qt_Estoque float NULL,
    Vl_CustoMedio decimal(18,4) NULL,
    PRIMARY KEY (Cd_Kardex, Cd_PessoaUsuaria)
);

CREATE TABLE LacreBomba (
    Cd_Bomba int NOT NULL,
    Cd_LacreBomba int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_LacreBomba varchar(20) NULL,
    Dt_AplicacaoLacreBomba datetime NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Bomba, Cd_LacreBomba, Cd_PessoaUsuaria)
);

CREATE TABLE LacresMDFe (
    Cd_PessoaUsuaria int NOT NULL,
    No_MDFe int NOT NULL,
    Ds_LacreMDFe varchar(20) NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_MDFe, Ds_LacreMDFe)
);

CREATE TABLE LanBancoHoras (
    Cd_Funcionario int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lancamento datetime NOT NULL,
    Fl_Digitado bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Historico varchar(50) NULL,
    No_LancamentoBancoHoras int NOT NULL,
    Qt_Minutos int NULL,
    Qt_Saldo int NULL,
    Tp_Lancamento int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Funcionario, Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoBancoHoras)
);

CREATE TABLE LanCaixaGeral (
    Cd_Caixa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Historico varchar(200) NULL,
    Dt_Conciliacao date NULL,
    Dt_Lancamento date NULL,
    Ic_Conciliado bit NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCaixaGeral int NOT NULL,
    No_SequenciaLancamentoCaixa int NULL,
    Vl_Lancamento decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LancamentoCaixaGeral)
);

CREATE TABLE LancamentoFluxoCaixa (
    Cd_ContaGerencial int NULL,
    Cd_LancamentoFluxoCaixa int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoLancamentoFluxoCaixa int NULL,
    Dt_LancamentoFluxoCaixa datetime NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCaixaGeral int NULL,
    No_LanCcBancaria int NULL,
    No_OrigemLancamentoFluxoCaixa int NULL,
    Vl_LancamentoFluxoCaixa decimal(18,4) NULL,
    PRIMARY KEY (Cd_LancamentoFluxoCaixa, Cd_PessoaUsuaria)
);

CREATE TABLE LancamentoPontoProgramaFidelidade (
    Cd_Abastecimento int NULL,
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_TipoNF int NULL,
    Cd_ContaFidelidade int NULL,
    Ds_LancamentoPontoProgramaFidelidade varchar(100) NULL,
    Dt_Emissao datetime NULL,
    Hr_Lancamento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_CupomFiscal int NULL,
    No_Impressora int NULL,
    No_LancamentoPontoProgramaFidelidade int NOT NULL,
    No_ModoIdentificacao int NULL,
    No_Nota int NULL,
    No_Operacao int NULL,
    No_ResgateProgramaFidelidade int NULL,
    Qt_Ponto decimal(18,4) NULL,
    Qt_Saldo decimal(18,4) NULL,
    Vl_Compra decimal(18,4) NULL,
    PRIMARY KEY (No_LancamentoPontoProgramaFidelidade)
);

CREATE TABLE LanCcBancaria (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoLanCCBancaria int NULL,
    Ds_Historico varchar(200) NULL,
    Dt_LanPrevisto date NULL,
    Dt_LanRealizado datetime NULL,
    Ic_Conciliado bit NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    Id_Lancamento varchar(10) NULL,
    Nm_Favorecido varchar(50) NULL,
    No_LanCcBancaria int NOT NULL,
    Vl_Lancamento decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    Cd_ConciliacaoOFX bigint NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LanCcBancaria)
);

CREATE TABLE LanCCPessoa (
    Cd_Pessoa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Historico varchar(60) NULL,
    Dt_Lancamento datetime NULL,
    Fl_Digitado bit NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCcPessoa int NOT NULL,
    Tp_Lancamento int NULL,
    Vl_Lancamento decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    Cd_SeqDespesa int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LancamentoCcPessoa)
);

CREATE TABLE LanContaGerencial (
    Cd_Caixa int NULL,
    Cd_CentroDeResultado int NULL,
    Cd_ConBan int NULL,
    Cd_ContaAReceber int NULL,
    Cd_ContaDRE int NULL,
    Cd_ContaGerencial int NOT NULL,
    Cd_DepositoCCBancaria int NULL,
    Cd_Devolucao int NULL,
    Cd_Emprestimo int NULL,
    Cd_Pagamento int NULL,
    Cd_Pessoa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProcessoContaGerencial int NULL,
    Cd_Produto int NULL,
    Cd_ResgateDeCheque int NULL,
    Cd_SequencialNota int NULL,
    Cd_TransferenciaBanco int NULL,
    Dt_Lancamento datetime NULL,
    Fl_IncluidoPorFecDiario bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Historico varchar(80) NULL,
    No_ContasAPagar int NULL,
    No_Despesa int NULL,
    No_Entrada int NULL,
    No_LaCcBancariaChequeTroco int NULL,
    No_Lancamento int NOT NULL,
    No_LoteChequeTroco int NULL,
    No_LoteLanContaGerencial int NULL,
    No_OrdemLancFecDiario int NULL,
    No_Recebimento int NULL,
    No_Receita int NULL,
    No_SaqueConBan int NULL,
    Vl_Lancamento decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaGerencial, Cd_PessoaUsuaria, No_Lancamento)
);

CREATE TABLE LanContaGerencialConsolidado (
    Cd_CentroDeResultado int NOT NULL,
    Cd_ContaGerencial int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Vl_Resultado decimal(18,4) NULL,
    Vl_Resultado01 decimal(18,4) NULL,
    Vl_Resultado02 decimal(18,4) NULL,
    Vl_Resultado03 decimal(18,4) NULL,
    Vl_Resultado04 decimal(18,4) NULL,
    Vl_Resultado05 decimal(18,4) NULL,
    Vl_Resultado06 decimal(18,4) NULL,
    Vl_Resultado07 decimal(18,4) NULL,
    Vl_Resultado08 decimal(18,4) NULL,
    Vl_Resultado09 decimal(18,4) NULL,
    Vl_Resultado10 decimal(18,4) NULL,
    Vl_Resultado11 decimal(18,4) NULL,
    Vl_Resultado12 decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CentroDeResultado, Cd_ContaGerencial, Cd_PessoaUsuaria, No_Ano, No_Mes)
);

CREATE TABLE LayOutCamposNotaFiscalSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Campo varchar(30) NOT NULL,
    Qt_Caracter int NULL,
    Qt_DistanciaEsquerdaEmMilimetro int NULL,
    Qt_DistanciaTopoEmMilimetro int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Nm_Campo)
);

CREATE TABLE LayoutCheque (
    Cd_Banco int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_CaracteresExtenso1 int NULL,
    Qt_CaracteresExtenso2 int NULL,
    Qt_CaracteresFavorecido int NULL,
    Qt_CaracteresValor int NULL,
    Qt_DistanciaEsquerdaAno int NULL,
    Qt_DistanciaEsquerdaDiaMes int NULL,
    Qt_DistanciaEsquerdaExtenso1 int NULL,
    Qt_DistanciaEsquerdaExtenso2 int NULL,
    Qt_DistanciaEsquerdaExtensoMes int NULL,
    Qt_DistanciaEsquerdaFavorecido int NULL,
    Qt_DistanciaEsquerdaIdentificacaoChequeEmitido int NULL,
    Qt_DistanciaEsquerdaLocalidade int NULL,
    Qt_DistanciaEsquerdaObservacao int NULL,
    Qt_DistanciaEsquerdaValor int NULL,
    Qt_DistanciaTopoData int NULL,
    Qt_DistanciaTopoExtenso1 int NULL,
    Qt_DistanciaTopoExtenso2 int NULL,
    Qt_DistanciaTopoFavorecido int NULL,
    Qt_DistanciaTopoIdentificacaoChequeEmitido int NULL,
    Qt_DistanciaTopoObservacao int NULL,
    Qt_DistanciaTopoValor int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Banco)
);

CREATE TABLE LayOutNotaFiscalSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LocalNFCanhoto int NULL,
    Qt_ComprimentoPapel int NULL,
    Qt_DistanciaDoTopoLinhaObservacao int NULL,
    Qt_DistanciaDoTopoPrimeiroItem int NULL,
    Qt_DistanciaDoTopoUltimoItem int NULL,
    Qt_LarguraPapel int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE LeiauteImportacaoEDI (
    IdAdministradoraCartao int NOT NULL,
    NoLeiauteImportacaoEDI int NOT NULL,
    DsLeiauteImportacaoEDI varchar(20) NULL,
    DtInicioUtilizacao datetime NULL,
    PRIMARY KEY (IdAdministradoraCartao, NoLeiauteImportacaoEDI)
);

CREATE TABLE Lembrete (
    Cd_Lembrete int NOT NULL,
    Cd_Pessoa int NOT NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_Usuario int NULL,
    Dt_Lembrete datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_Assunto varchar(30) NULL,
    No_Documento int NULL,
    No_TipoDocumento int NULL,
    Te_Lembrete varchar(255) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Lembrete, Cd_Pessoa)
);

CREATE TABLE LiberacaoBico (
    Cd_Abastecimento int NULL,
    Cd_Bico int NOT NULL,
    Cd_Cliente int NULL,
    Cd_Funcionario int NULL,
    Cd_LiberacaoBico int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Veiculo varchar(8) NULL,
    Ds_IdentificadorRFIDCliente varchar(16) NULL,
    Ds_IdentificadorRFIDFrentista varchar(16) NULL,
    No_Km int NULL,
    No_Situacao int NULL,
    Qt_Litros decimal(18,4) NULL,
    Vl_Limite decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    PRIMARY KEY (Cd_Bico, Cd_LiberacaoBico, Cd_PessoaUsuaria)
);

CREATE TABLE Lmc (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ds_Observacao1 varchar(50) NULL,
    Ds_Observacao2 varchar(50) NULL,
    Ds_Observacao3 varchar(50) NULL,
    Ds_Observacao4 varchar(50) NULL,
    Ds_Observacao5 varchar(50) NULL,
    Ds_Precos varchar(40) NULL,
    Dt_Lmc datetime NOT NULL,
    Dt_NF1 datetime NULL,
    Dt_NF2 datetime NULL,
    Dt_NF3 datetime NULL,
    Dt_NF4 datetime NULL,
    Dt_NF5 datetime NULL,
    Dt_NF6 datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_EstAbeTanq1 varchar(10) NULL,
    Nm_EstAbeTanq2 varchar(10) NULL,
    Nm_EstAbeTanq3 varchar(10) NULL,
    Nm_EstAbeTanq4 varchar(10) NULL,
    Nm_EstAbeTanq5 varchar(10) NULL,
    Nm_EstAbeTanq6 varchar(10) NULL,
    Nm_EstFecTanq1 varchar(10) NULL,
    Nm_EstFecTanq2 varchar(10) NULL,
    Nm_EstFecTanq3 varchar(10) NULL,
    Nm_EstFecTanq4 varchar(10) NULL,
    Nm_EstFecTanq5 varchar(10) NULL,
    Nm_EstFecTanq6 varchar(10) NULL,
    No_Bico1 int NULL,
    No_Bico10 int NULL,
    No_Bico11 int NULL,
    No_Bico12 int NULL,
    No_Bico13 int NULL,
    No_Bico14 int NULL,
    No_Bico15 int NULL,
    No_Bico16 int NULL,
    No_Bico17 int NULL,
    No_Bico18 int NULL,
    No_Bico19 int NULL,
    No_Bico2 int NULL,
    No_Bico20 int NULL,
    No_Bico3 int NULL,
    No_Bico4 int NULL,
    No_Bico5 int NULL,
    No_Bico6 int NULL,
    No_Bico7 int NULL,
    No_Bico8 int NULL,
    No_Bico9 int NULL,
    No_EncAbe1 float NULL,
    No_EncAbe10 float NULL,
    No_EncAbe11 float NULL,
    No_EncAbe12 float NULL,
    No_EncAbe13 float NULL,
    No_EncAbe14 float NULL,
    No_EncAbe15 float NULL,
    No_EncAbe16 float NULL,
    No_EncAbe17 float NULL,
    No_EncAbe18 float NULL,
    No_EncAbe19 float NULL,
    No_EncAbe2 float NULL,
    No_EncAbe20 float NULL,
    No_EncAbe3 float NULL,
    No_EncAbe4 float NULL,
    No_EncAbe5 float NULL,
    No_EncAbe6 float NULL,
    No_EncAbe7 float NULL,
    No_EncAbe8 float NULL,
    No_EncAbe9 float NULL,
    No_EncFec1 float NULL,
    No_EncFec10 float NULL,
    No_EncFec11 float NULL,
    No_EncFec12 float NULL,
    No_EncFec13 float NULL,
    No_EncFec14 float NULL,
    No_EncFec15 float NULL,
    No_EncFec16 float NULL,
    No_EncFec17 float NULL,
    No_EncFec18 float NULL,
    No_EncFec19 float NULL,
    No_EncFec2 float NULL,
    No_EncFec20 float NULL,
    No_EncFec3 float NULL,
    No_EncFec4 float NULL,
    No_EncFec5 float NULL,
    No_EncFec6 float NULL,
    No_EncFec7 float NULL,
    No_EncFec8 float NULL,
    No_EncFec9 float NULL,
    No_NF1 int NULL,
    No_NF2 int NULL,
    No_NF3 int NULL,
    No_NF4 int NULL,
    No_NF5 int NULL,
    No_NF6 int NULL,
    No_Pagina int NULL,
    No_TanqDes1 int NULL,
    No_TanqDes2 int NULL,
    No_TanqDes3 int NULL,
    No_TanqDes4 int NULL,
    No_TanqDes5 int NULL,
    No_TanqDes6 int NULL,
    No_Tanque1 varchar(10) NULL,
    No_Tanque10 varchar(10) NULL,
    No_Tanque11 varchar(11) NULL,
    No_Tanque12 varchar(12) NULL,
    No_Tanque13 varchar(13) NULL,
    No_Tanque14 varchar(14) NULL,
    No_Tanque15 varchar(15) NULL,
    No_Tanque16 varchar(16) NULL,
    No_Tanque17 varchar(17) NULL,
    No_Tanque18 varchar(18) NULL,
    No_Tanque19 varchar(19) NULL,
    No_Tanque2 varchar(10) NULL,
    No_Tanque20 varchar(20) NULL,
    No_Tanque3 varchar(10) NULL,
    No_Tanque4 varchar(10) NULL,
    No_Tanque5 varchar(10) NULL,
    No_Tanque6 varchar(10) NULL,
    No_Tanque7 varchar(10) NULL,
    No_Tanque8 varchar(10) NULL,
    No_Tanque9 varchar(10) NULL,
    Qt_Afericoes1 float NULL,
    Qt_Afericoes10 float NULL,
    Qt_Afericoes11 float NULL,
    Qt_Afericoes12 float NULL,
    Qt_Afericoes13 float NULL,
    Qt_Afericoes14 float NULL,
    Qt_Afericoes15 float NULL,
    Qt_Afericoes16 float NULL,
    Qt_Afericoes17 float NULL,
    Qt_Afericoes18 float NULL,
    Qt_Afericoes19 float NULL,
    Qt_Afericoes2 float NULL,
    Qt_Afericoes20 float NULL,
    Qt_Afericoes3 float NULL,
    Qt_Afericoes4 float NULL,
    Qt_Afericoes5 float NULL,
    Qt_Afericoes6 float NULL,
    Qt_Afericoes7 float NULL,
    Qt_Afericoes8 float NULL,
    Qt_Afericoes9 float NULL,
    Qt_EstAbeTanq1 float NULL,
    Qt_EstAbeTanq2 float NULL,
    Qt_EstAbeTanq3 float NULL,
    Qt_EstAbeTanq4 float NULL,
    Qt_EstAbeTanq5 float NULL,
    Qt_EstAbeTanq6 float NULL,
    Qt_EstFecTanq1 float NULL,
    Qt_EstFecTanq2 float NULL,
    Qt_EstFecTanq3 float NULL,
    Qt_EstFecTanq4 float NULL,
    Qt_EstFecTanq5 float NULL,
    Qt_EstFecTanq6 float NULL,
    Qt_EstoqueEscritural float NULL,
    Qt_EstoqueFechamento float NULL,
    Qt_PerdasSobras float NULL,
    Qt_TotEstAbertura float NULL,
    Qt_TotEstFechamento float NULL,
    Qt_TotVolumeRec float NULL,
    Qt_Venda1 float NULL,
    Qt_Venda10 float NULL,
    Qt_Venda11 float NULL,
    Qt_Venda12 float NULL,
    Qt_Venda13 float NULL,
    Qt_Venda14 float NULL,
    Qt_Venda15 float NULL,
    Qt_Venda16 float NULL,
    Qt_Venda17 float NULL,
    Qt_Venda18 float NULL,
    Qt_Venda19 float NULL,
    Qt_Venda2 float NULL,
    Qt_Venda20 float NULL,
    Qt_Venda3 float NULL,
    Qt_Venda4 float NULL,
    Qt_Venda5 float NULL,
    Qt_Venda6 float NULL,
    Qt_Venda7 float NULL,
    Qt_Venda8 float NULL,
    Qt_Venda9 float NULL,
    Qt_VendaDia float NULL,
    Qt_VolumeDisp float NULL,
    Qt_VolumeRec1 float NULL,
    Qt_VolumeRec2 float NULL,
    Qt_VolumeRec3 float NULL,
    Qt_VolumeRec4 float NULL,
    Qt_VolumeRec5 float NULL,
    Qt_VolumeRec6 float NULL,
    Vl_VendasAcuMes decimal(18,4) NULL,
    Vl_VendasDia decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc)
);

CREATE TABLE LmcEmAndamento (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lmc datetime NOT NULL,
    Cd_Produto int NOT NULL,
    No_Pagina smallint NULL,
    Nm_EstAbeTanq1 varchar(10) NULL,
    Nm_EstAbeTanq2 varchar(10) NULL,
    Nm_EstAbeTanq3 varchar(10) NULL,
    Nm_EstAbeTanq4 varchar(10) NULL,
    Nm_EstAbeTanq5 varchar(10) NULL,
    Nm_EstAbeTanq6 varchar(10) NULL,
    Qt_EstAbeTanq1 float NULL,
    Qt_EstAbeTanq2 float NULL,
    Qt_EstAbeTanq3 float NULL,
    Qt_EstAbeTanq4 float NULL,
    Qt_EstAbeTanq5 float NULL,
    Qt_EstAbeTanq6 float NULL,
    Qt_TotEstAbertura float NULL,
    No_NF1 int NULL,
    No_NF2 int NULL,
    No_NF3 int NULL,
    No_NF4 int NULL,
    No_NF5 int NULL,
    No_NF6 int NULL,
    Dt_NF1 datetime NULL,
    Dt_NF2 datetime NULL,
    Dt_NF3 datetime NULL,
    Dt_NF4 datetime NULL,
    Dt_NF5 datetime NULL,
    Dt_NF6 datetime NULL,
    No_TanqDes1 tinyint NULL,
    No_TanqDes2 tinyint NULL,
    No_TanqDes3 tinyint NULL,
    No_TanqDes4 tinyint NULL,
    No_TanqDes5 tinyint NULL,
    No_TanqDes6 tinyint NULL,
    Qt_VolumeRec1 float NULL,
    Qt_VolumeRec2 float NULL,
    Qt_VolumeRec3 float NULL,
    Qt_VolumeRec4 float NULL,
    Qt_VolumeRec5 float NULL,
    Qt_VolumeRec6 float NULL,
    Qt_TotVolumeRec float NULL,
    Qt_VolumeDisp float NULL,
    No_Tanque1 varchar(10) NULL,
    No_Tanque2 varchar(10) NULL,
    No_Tanque3 varchar(10) NULL,
    No_Tanque4 varchar(10) NULL,
    No_Tanque5 varchar(10) NULL,
    No_Tanque6 varchar(10) NULL,
    No_Tanque7 varchar(10) NULL,
    No_Tanque8 varchar(10) NULL,
    No_Tanque9 varchar(10) NULL,
    No_Tanque10 varchar(10) NULL,
    No_Tanque11 varchar(11) NULL,
    No_Tanque12 varchar(12) NULL,
    No_Tanque13 varchar(13) NULL,
    No_Tanque14 varchar(14) NULL,
    No_Tanque15 varchar(15) NULL,
    No_Tanque16 varchar(16) NULL,
    No_Tanque17 varchar(17) NULL,
    No_Tanque18 varchar(18) NULL,
    No_Tanque19 varchar(19) NULL,
    No_Tanque20 varchar(20) NULL,
    No_Bico1 tinyint NULL,
    No_Bico2 tinyint NULL,
    No_Bico3 tinyint NULL,
    No_Bico4 tinyint NULL,
    No_Bico5 tinyint NULL,
    No_Bico6 tinyint NULL,
    No_Bico7 tinyint NULL,
    No_Bico8 tinyint NULL,
    No_Bico9 tinyint NULL,
    No_Bico10 tinyint NULL,
    No_Bico11 tinyint NULL,
    No_Bico12 tinyint NULL,
    No_Bico13 tinyint NULL,
    No_Bico14 tinyint NULL,
    No_Bico15 tinyint NULL,
    No_Bico16 tinyint NULL,
    No_Bico17 tinyint NULL,
    No_Bico18 tinyint NULL,
    No_Bico19 tinyint NULL,
    No_Bico20 tinyint NULL,
    No_EncFec1 float NULL,
    No_EncFec2 float NULL,
    No_EncFec3 float NULL,
    No_EncFec4 float NULL,
    No_EncFec5 float NULL,
    No_EncFec6 float NULL,
    No_EncFec7 float NULL,
    No_EncFec8 float NULL,
    No_EncFec9 float NULL,
    No_EncFec10 float NULL,
    No_EncFec11 float NULL,
    No_EncFec12 float NULL,
    No_EncFec13 float NULL,
    No_EncFec14 float NULL,
    No_EncFec15 float NULL,
    No_EncFec16 float NULL,
    No_EncFec17 float NULL,
    No_EncFec18 float NULL,
    No_EncFec19 float NULL,
    No_EncFec20 float NULL,
    No_EncAbe1 float NULL,
    No_EncAbe2 float NULL,
    No_EncAbe3 float NULL,
    No_EncAbe4 float NULL,
    No_EncAbe5 float NULL,
    No_EncAbe6 float NULL,
    No_EncAbe7 float NULL,
    No_EncAbe8 float NULL,
    No_EncAbe9 float NULL,
    No_EncAbe10 float NULL,
    No_EncAbe11 float NULL,
    No_EncAbe12 float NULL,
    No_EncAbe13 float NULL,
    No_EncAbe14 float NULL,
    No_EncAbe15 float NULL,
    No_EncAbe16 float NULL,
    No_EncAbe17 float NULL,
    No_EncAbe18 float NULL,
    No_EncAbe19 float NULL,
    No_EncAbe20 float NULL,
    Qt_Afericoes1 float NULL,
    Qt_Afericoes2 float NULL,
    Qt_Afericoes3 float NULL,
    Qt_Afericoes4 float NULL,
    Qt_Afericoes5 float NULL,
    Qt_Afericoes6 float NULL,
    Qt_Afericoes7 float NULL,
    Qt_Afericoes8 float NULL,
    Qt_Afericoes9 float NULL,
    Qt_Afericoes10 float NULL,
    Qt_Afericoes11 float NULL,
    Qt_Afericoes12 float NULL,
    Qt_Afericoes13 float NULL,
    Qt_Afericoes14 float NULL,
    Qt_Afericoes15 float NULL,
    Qt_Afericoes16 float NULL,
    Qt_Afericoes17 float NULL,
    Qt_Afericoes18 float NULL,
    Qt_Afericoes19 float NULL,
    Qt_Afericoes20 float NULL,
    Qt_Venda1 float NULL,
    Qt_Venda2 float NULL,
    Qt_Venda3 float NULL,
    Qt_Venda4 float NULL,
    Qt_Venda5 float NULL,
    Qt_Venda6 float NULL,
    Qt_Venda7 float NULL,
    Qt_Venda8 float NULL,
    Qt_Venda9 float NULL,
    Qt_Venda10 float NULL,
    Qt_Venda11 float NULL,
    Qt_Venda12 float NULL,
    Qt_Venda13 float NULL,
    Qt_Venda14 float NULL,
    Qt_Venda15 float NULL,
    Qt_Venda16 float NULL,
    Qt_Venda17 float NULL,
    Qt_Venda18 float NULL,
    Qt_Venda19 float NULL,
    Qt_Venda20 float NULL,
    Qt_VendaDia float NULL,
    Qt_EstoqueEscritural float NULL,
    Qt_EstoqueFechamento float NULL,
    Qt_PerdasSobras float NULL,
    Vl_VendasDia money NULL,
    Vl_VendasAcuMes money NULL,
    Nm_EstFecTanq1 varchar(10) NULL,
    Nm_EstFecTanq2 varchar(10) NULL,
    Nm_EstFecTanq3 varchar(10) NULL,
    Nm_EstFecTanq4 varchar(10) NULL,
    Nm_EstFecTanq5 varchar(10) NULL,
    Nm_EstFecTanq6 varchar(10) NULL,
    Qt_EstFecTanq1 float NULL,
    Qt_EstFecTanq2 float NULL,
    Qt_EstFecTanq3 float NULL,
    Qt_EstFecTanq4 float NULL,
    Qt_EstFecTanq5 float NULL,
    Qt_EstFecTanq6 float NULL,
    Qt_TotEstFechamento float NULL,
    Ds_Observacao1 varchar(50) NULL,
    Ds_Observacao2 varchar(50) NULL,
    Ds_Observacao3 varchar(50) NULL,
    Ds_Observacao4 varchar(50) NULL,
    Ds_Observacao5 varchar(50) NULL,
    Ds_Precos varchar(40) NULL,
    Ic_AjustarDiferencaLMC bit NULL,
    Ic_NaoConcluir bit NULL,
    Nm_Produto varchar(120) NULL,
    Cd_SisTubulacao int NULL,
    Ds_Tanques varchar(120) NULL,
    Qt_Diferenca float NULL,
    Qt_Estoque float NULL,
    Qt_DiferencaConstatada float NULL,
    Qt_DifrencaPermitida float NULL,
    Qt_DiferencaAConsiderar float NULL,
    Qt_EstoqueSisTubulacaoAntesAlteracao float NULL,
    Ic_DiferencaMenorQuePermitido bit NULL,
    Ic_IgnorarEstoqueAcimaCapacidadeTanque bit NULL,
    Ic_PerguntarDiferencaAcimaPermitido bit NULL,
    Ds_JustifivativaQueJaExistia varchar(500) NULL,
    Ds_Justificativa varchar(500) NULL,
    Cd_Kardex int NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao bigint NULL,
    No_BDFezAtualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc)
);

CREATE TABLE LocalRelatorioMostrado (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Relatorio int NOT NULL,
    Ds_LocalRelatorio varchar(200) NOT NULL,
    Ds_Relatorio varchar(200) NULL,
    Ic_UtilizadoSistema01 bit NULL,
    Ic_UtilizadoSistema05 bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio)
);

CREATE TABLE LogBackup (
    IdLogBackup int NOT NULL,
    IdBackup int NULL,
    NoSequenciaBackup int NULL,
    HrBackupNuvem datetime NULL,
    HrBackupCliente datetime NULL,
    DsHashMD5 varchar(32) NULL,
    IcFoiConferidoBackupNuvem bit NULL,
    PRIMARY KEY (IdLogBackup)
);

CREATE TABLE LogDocumentoEmitidoECF (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_TipoDocumento varchar(3) NULL,
    Dt_Emissao datetime NOT NULL,
    Dt_Fim datetime NULL,
    Dt_Inicio datetime NULL,
    Ic_Sangria bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_Suprimento bit NULL,
    No_ChecksumPAF int NULL,
    No_ContadorCDC int NULL,
    No_ContadorGNF int NULL,
    No_ContadorGRG int NULL,
    No_COO int NOT NULL,
    No_Impressora int NOT NULL,
    Vl_Documento decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Emissao, No_COO, No_Impressora)
);

CREATE TABLE LogErros (
    IdLogErros int NOT NULL,
    DsErro varchar(8000) NULL,
    HrLogErro datetime NULL,
    IdCliente int NULL,
    IdModuloSistema int NULL,
    DtLogErros datetime NULL,
    PRIMARY KEY (IdLogErros)
);

CREATE TABLE LogFechamentoDiario (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Edicao datetime NOT NULL,
    Cd_UsuarioEdicao int NULL,
    Dt_FechamentoFiscal datetime NULL,
    Dt_FechamentoGerencial datetime NULL,
    Dt_FechamentoCaixa datetime NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Edicao)
);

CREATE TABLE LogIntegracao (
    Ds_Chave varchar(50) NULL,
    Ds_Evento varchar(2) NULL,
    Hr_Sincronizacao datetime NULL,
    Id_Integracao int NOT NULL,
    Nm_Tabela varchar(100) NULL,
    PRIMARY KEY (Id_Integracao)
);

CREATE TABLE LogLiberacaoBico (
    Cd_Bico int NULL,
    Cd_Caixa int NULL,
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Veiculo varchar(8) NULL,
    Dt_Liberacao datetime NULL,
    Ic_BaixaAutomatica bit NULL,
    No_Liberacao int NOT NULL,
    No_TipoHardware int NULL,
    No_TipoPagamento int NULL,
    No_TipoVencimento int NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Liberacao)
);

CREATE TABLE LogNtkConvencional (
    C000_Comando varchar(3) NULL,
    C001_Identificacao int NULL,
    C002_DocumentoFiscal int NULL,
    C003_ValorTotal int NULL,
    C004_TipoMoeda int NULL,
    C007_IdentificacaoCliente varchar(16) NULL,
    C009_StatusTransacao varchar(3) NULL,
    C010_RedeAdquirente varchar(8) NULL,
    C011_TipoTransacao int NULL,
    C012_NSURedeAdquirente varchar(40) NULL,
    C013_CodigoAutorizacao varchar(6) NULL,
    C017_TipoParcelamento int NULL,
    C018_NoParcelas int NULL,
    C022_DataComprovante varchar(8) NULL,
    C023_HoraComprovante varchar(6) NULL,
    C025_NSUOriginal varchar(40) NULL,
    C026_DataTransacaoOriginal varchar(10) NULL,
    C027_CodControlePayGo varchar(30) NULL,
    C030_MensagemOperador varchar(40) NULL,
    C040_NomeCartaoAdm varchar(12) NULL,
    C706_CapacidadeAutomacao int NULL,
    C707_ValorOriginal int NULL,
    C708_ValorTroco int NULL,
    C709_ValorDesconto int NULL,
    C716_NomeEmpresaAutomacao varchar(40) NULL,
    C717_DataHoraCupomFiscal varchar(12) NULL,
    C718_NoTerminal varchar(50) NULL,
    C719_CodEstabelecimento varchar(50) NULL,
    C729_StatusConfirmacaoTransacao int NULL,
    C730_Operacao int NULL,
    C731_TipoCartao int NULL,
    C732_TipoFinanciamento int NULL,
    C733_VersaoInterface int NULL,
    C735_NomeAplicacaoAutomacao varchar(40) NULL,
    C736_VersaoAplicacaoAutomacao varchar(20) NULL,
    C737_TipoImpressaoViasComprovante int NULL,
    C738_RegistroCertificacao varchar(20) NULL,
    C739_CodRedeAdquirente int NULL,
    C740_NumCartao varchar(19) NULL,
    C741_NomeCliente varchar(40) NULL,
    C742_NomeCartao varchar(40) NULL,
    C743_ValorDevido int NULL,
    C744_ValorReajustado int NULL,
    C999_RegistroFinalizador int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_LogNtkConvencional int NOT NULL,
    No_TransacaoTEF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LogNtkConvencional)
);

CREATE TABLE LogNtkPosWeb (
    AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente varchar(50) NULL,
    AUTHCODE_CodigoDeAutorizacao varchar(6) NULL,
    AUTHSYST_NomeAdquirente varchar(20) NULL,
    AUTLOCREF_IdentificadorTransacaoExclusivoSistema varchar(50) NULL,
    AUTMERCHID_IdentificadorComercianteAdquirente varchar(50) NULL,
    AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador varchar(3) NULL,
    BOARDINGTAX_ValorDaTaxaEmbarque varchar(12) NULL,
    CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback varchar(4) NULL,
    CARDNAME_NomeDoCartaoOuEmissor varchar(12) NULL,
    CARDPARCPAN_NumeroCartaoMascarado varchar(19) NULL,
    CARDTYPE_ModalidadeTransacaoCartao int NULL,
    CASHBACKAMT_ValorDoSaqueTroco varchar(12) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    [CHOLDVERIF_verificaçãoOfflineDaSenha] varchar(1) NULL,
    CURRENCY_CodigoDeMoeda int NULL,
    DATETIME_DataHoraTransacao bigint NULL,
    DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor varchar(3) NULL,
    DUEAMNT_ValorPeloUsuario varchar(12) NULL,
    FINTYPE_ModalidadeFinanciamentoDaTransacao int NULL,
    FISCALREF_NumeroDaFatura varchar(12) NULL,
    Ic_Sincronizado bit NULL,
    INSTALLMDATE_DadosVencimentoPrimeiraParcela varchar(6) NULL,
    INSTALLMENTS_QuantidadeDeParcelas int NULL,
    LANGUAGE_IdiomaUsadoParaInterfaceComCliente varchar(1) NULL,
    [MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial] varchar(127) NULL,
    MERCHADDDATA2_NiveisAdicionaisNegocio varchar(127) NULL,
    MERCHADDDATA3_DadosAdicionaisNegocio varchar(127) NULL,
    MERCHADDDATA4_DadosAdicionaisNegocio varchar(127) NULL,
    MERCHANTCNPJCPF_CnpjOuCPF varchar(14) NULL,
    No_BDFezAtualizacao int NULL,
    No_LogNtkPosWeb int NOT NULL,
    No_TransacaoTEF int NULL,
    OPERATION_TransacaoRealizada varchar(2) NULL,
    [PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente] varchar(50) NULL,
    PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente varchar(20) NULL,
    PNDAUTLOCREF_ReferenciaParaOrganizacaoErro varchar(50) NULL,
    PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente varchar(9) NULL,
    PRODUCTNAME_NomeTipoProdutoUtilizado varchar(20) NULL,
    RCPTCHOLDER_ComprovanteViaPortador varchar(3200) NULL,
    RCPTCHSHORT_ComprovanteViaReduzida varchar(3200) NULL,
    RCPTFULL_ComprovanteViaCompleta varchar(3200) NULL,
    RCPTMERCH_ComprovanteViaEstabelecimento varchar(3200) NULL,
    READJUSTEDAMNT_ValorTotalDaTransacaoReajustado varchar(12) NULL,
    REQNUM_IdentificadorExclusivoTransacao int NULL,
    RESULT_CasoSejaExecutadoFuncaoRetornada varchar(80) NULL,
    RESULTMSG_CodigoDeErro varchar(80) NULL,
    TIPAMOUNT_ValorDaTaxaDeServico varchar(12) NULL,
    TOTAMNT_ValorFinalTransacao bigint NULL,
    TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal varchar(6) NULL,
    TRNORIGDATE_DataTransacaoOriginal int NULL,
    TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal varchar(50) NULL,
    TRNORIGTIME_HorarioTransacaoOriginal int NULL,
    VIRTMERCH_IdentificadorComercianteSistema int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LogNtkPosWeb)
);

CREATE TABLE LogPrecoProduto (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Dt_Edicao datetime NOT NULL,
    Vl_Preco decimal(13,3) NULL,
    Cd_UsuarioEdicao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Edicao)
);

CREATE TABLE Logradouro (
    Cd_Logradouro int NULL
);

CREATE TABLE LogSincronizacao (
    Ds_Chave varchar(200) NULL,
    Ds_Evento varchar(1) NULL,
    Hr_Sincronizacao datetime NULL,
    Id_Sincronizacao bigint NOT NULL,
    Nm_Tabela varchar(100) NULL,
    Nm_UsuarioDB varchar(50) NULL,
    No_BinaryChecksum int NULL,
    Hr_Sincronizou datetime NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Id_Sincronizacao)
);

CREATE TABLE LogSincronizacaoAdministradoraFidelidade (
    Id_SincronizacaoAdministradoraFidelidade bigint NOT NULL,
    Nm_Tabela varchar(100) NULL,
    Hr_Sincronizacao datetime NULL,
    Ds_Chave varchar(50) NULL,
    PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade)
);

CREATE TABLE LogSiTefConvencional (
    C000_Header varchar(8) NULL,
    C001_Identificacao int NULL,
    C002_RegistroFiscalVinculado int NULL,
    C003_Valor decimal(18,4) NULL,
    C004_Moeda int NULL,
    C005_Cmc7 varchar(30) NULL,
    C006_TipoPessoa varchar(1) NULL,
    C007_DocumentoPessoa varchar(16) NULL,
    C008_DataDoCheque varchar(8) NULL,
    C009_StatusTransacao varchar(30) NULL,
    C010_BinCartao int NULL,
    C010_CodBandeira varchar(5) NULL,
    C010_CodRedeAutorizadora varchar(3) NULL,
    C010_Rede varchar(16) NULL,
    C011_TipoTransacao int NULL,
    C012_NumeroTransacao int NULL,
    C013_CodigoAutorizacao varchar(6) NULL,
    C015_DataTransacaoHost varchar(10) NULL,
    C017_TipoParcelamento int NULL,
    C018_QuantidadeParcelas int NULL,
    C019_DataParcelaTransacao varchar(8) NULL,
    C020_ValorParcela varchar(12) NULL,
    C022_DataTransacao varchar(8) NULL,
    C023_HoraTransacao varchar(6) NULL,
    C025_NumeroTransacaoCancelada varchar(12) NULL,
    C026_DataHoraTransacaoCancelada varchar(10) NULL,
    C027_Finalizacao varchar(30) NULL,
    C030_TextoEspecialOperador varchar(40) NULL,
    C032_Autenticacao varchar(39) NULL,
    C033_Banco varchar(4) NULL,
    C034_Agencia varchar(1) NULL,
    C035_AgenciaDC varchar(1) NULL,
    C036_ContaCorrente varchar(1) NULL,
    C037_ContaCorrenteDC varchar(1) NULL,
    C038_NumeroDoCheque varchar(1) NULL,
    C039_NumeroDoChequeDC varchar(1) NULL,
    C040_DataExpiraPreAutorizacao varchar(8) NULL,
    C042_CodCompensacao varchar(3) NULL,
    C043_NumeroTransacaoSitef int NULL,
    C047_CodResposta varchar(2) NULL,
    C051_CodRespostaExtendido varchar(11) NULL,
    C150_CodEstabelecimento varchar(1) NULL,
    C170_NumeroTransacaoHost int NULL,
    C171_NumeroTransacaoSitef int NULL,
    C172_CodAutorizacaoHost varchar(6) NULL,
    C173_NomeProdutoRede varchar(16) NULL,
    C174_CodRedeAutorizadora varchar(2) NULL,
    C204_DataEmissaoCupom varchar(8) NULL,
    C204_NumeroCupom int NULL,
    C210_HoraCupomFiscal varchar(6) NULL,
    C250_CodProduto int NULL,
    C250_LitrosCombustivel varchar(1) NULL,
    C250_MatriculaMotorista int NULL,
    C250_Placa varchar(8) NULL,
    C250_Quilometragem int NULL,
    C400_ChaveDeAcesso varchar(20) NULL,
    C806_IcPermiteParcelamento varchar(1) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_LogSitefConvencional int NOT NULL,
    No_TransacaoTEF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LogSitefConvencional)
);

CREATE TABLE LogSitefPos (
    BANDEIRA varchar(30) NULL, -- the brand name the web app writes (HomeController ObterBandeira, up to 29 characters)
    Cd_PessoaUsuaria int NOT NULL,
    COD_AUTORIZACAO varchar(15) NULL,
    COD_CLIENTE varchar(20) NULL,
    CODRESP varchar(2) NULL,
    CODTRANS varchar(2) NULL,
    COMP_CUPOM_FISCAL varchar(20) NULL,
    COMP_DATA_FISCAL varchar(8) NULL,
    COMP_HORA_FISCAL varchar(6) NULL,
    DATAHORA_SITEF varchar(14) NULL,
    EMPRESA varchar(8) NULL,
    Ic_Sincronizado bit NULL,
    MOD_TRN int NULL,
    No_BDFezAtualizacao int NULL,
    No_LogSitefPos int NOT NULL,
    No_TransacaoTEF int NULL,
    NOME_PORTADOR varchar(60) NULL,
    NSU_HOST varchar(15) NULL,
    NSU_HOST_DIGITADO varchar(15) NULL,
    NSU_HOST_RECARGA varchar(15) NULL,
    NSU_SITEF varchar(6) NULL,
    NSU_SITEF_RECARGA varchar(6) NULL,
    NUM_PARC int NULL,
    PAN_CARTAO_MASCARADO varchar(25) NULL,
    REDE_AUT varchar(20) NULL, -- the network name the web app writes (HomeController ObterRedeAutorizadora, up to 18)
    REENVIO int NULL,
    SUB_NOME_FANTASIA varchar(22) NULL,
    TERMINAL varchar(8) NULL,
    TIPO_PARC varchar(2) NULL,
    TIPO_TRN int NULL,
    VALOR decimal(18,4) NULL,
    VENCIMENTO_CARTAO varchar(4) NULL,
    VLTROCO decimal(18,4) NULL,
    Ds_Identificacao varchar(20) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LogSitefPos)
);

CREATE TABLE LogSmartTEF (
    Cd_PessoaUsuaria int NOT NULL,
    No_TransacaoTEF int NOT NULL,
    Ds_Retorno varchar(max) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_TransacaoTEF)
);

CREATE TABLE LoteArquivoCNAB240 (
    Cd_ArquivoCNAB240 int NOT NULL,
    Cd_LoteArquivoCNAB240 int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_FormaLancamento int NULL,
    No_IndicativoFormaDebito int NULL,
    No_TipoServico int NULL,
    PRIMARY KEY (Cd_ArquivoCNAB240, Cd_LoteArquivoCNAB240, Cd_PessoaUsuaria)
);

CREATE TABLE ManifestacaoNFe (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ChaveNfe varchar(44) NULL,
    Ds_CnpjOuCpf varchar(18) NULL,
    Ds_DigestValue varchar(28) NULL,
    Ds_InscricaoEstadual varchar(14) NULL,
    Ds_Justificativa varchar(1000) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_Protocolo varchar(15) NULL,
    Hr_Autorizacao datetime NULL,
    Hr_Emissao datetime NULL,
    Ic_FoiBaixadoXml bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_PessoaEmitente varchar(60) NULL,
    No_Nota int NULL,
    No_Nsu bigint NOT NULL,
    No_SituacaoNfe int NULL,
    No_TipoEvento int NULL,
    No_TipoOperacao int NULL,
    No_VersaoLeiaute decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Ds_CNPJEmitente varchar(255) NULL,
    Dt_Emissao datetime NULL,
    Ic_LancadoEmNotaEntrada bit NULL,
    Nm_EmitenteNfe varchar(150) NULL,
    No_CheckSumPAF int NULL,
    No_SituacaoManifestacao int NULL,
    Vl_Nfe decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Nsu)
);

CREATE TABLE MapaResumoECF (
    Al_T01 decimal(18,4) NULL,
    Al_T02 decimal(18,4) NULL,
    Al_T03 decimal(18,4) NULL,
    Al_T04 decimal(18,4) NULL,
    Al_T05 decimal(18,4) NULL,
    Al_T06 decimal(18,4) NULL,
    Al_T07 decimal(18,4) NULL,
    Al_T08 decimal(18,4) NULL,
    Al_T09 decimal(18,4) NULL,
    Al_T10 decimal(18,4) NULL,
    Al_T11 decimal(18,4) NULL,
    Al_T12 decimal(18,4) NULL,
    Al_T13 decimal(18,4) NULL,
    Al_T14 decimal(18,4) NULL,
    Al_T15 decimal(18,4) NULL,
    Al_T16 decimal(18,4) NULL,
    Al_T17 decimal(18,4) NULL,
    Al_T18 decimal(18,4) NULL,
    Al_T19 decimal(18,4) NULL,
    Al_T20 decimal(18,4) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_EmissaoReducaoZ datetime NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Checksum int NULL,
    No_ContadorReinicioDeOperacao int NULL,
    No_CupomFiscalFinal int NULL,
    No_CupomFiscalInicial int NULL,
    No_Impressora bigint NOT NULL,
    No_OrdemUsuario int NULL,
    Qt_ContOperacoes int NULL,
    Qt_ContReducoes bigint NOT NULL,
    Tp_T01 int NULL,
    Tp_T02 int NULL,
    Tp_T03 int NULL,
    Tp_T04 int NULL,
    Tp_T05 int NULL,
    Tp_T06 int NULL,
    Tp_T07 int NULL,
    Tp_T08 int NULL,
    Tp_T09 int NULL,
    Tp_T10 int NULL,
    Tp_T11 int NULL,
    Tp_T12 int NULL,
    Tp_T13 int NULL,
    Tp_T14 int NULL,
    Tp_T15 int NULL,
    Tp_T16 int NULL,
    Tp_T17 int NULL,
    Tp_T18 int NULL,
    Tp_T19 int NULL,
    Tp_T20 int NULL,
    Vl_Acrescimos decimal(18,4) NULL,
    Vl_Cancelamentos decimal(18,4) NULL,
    Vl_Descontos decimal(18,4) NULL,
    Vl_GTotalFinal decimal(18,4) NULL,
    Vl_GTotalInicial decimal(18,4) NULL,
    Vl_Isentas decimal(18,4) NULL,
    Vl_NaoIncidencia decimal(18,4) NULL,
    Vl_Servicos decimal(18,4) NULL,
    Vl_SubTrib decimal(18,4) NULL,
    Vl_T01 decimal(18,4) NULL,
    Vl_T02 decimal(18,4) NULL,
    Vl_T03 decimal(18,4) NULL,
    Vl_T04 decimal(18,4) NULL,
    Vl_T05 decimal(18,4) NULL,
    Vl_T06 decimal(18,4) NULL,
    Vl_T07 decimal(18,4) NULL,
    Vl_T08 decimal(18,4) NULL,
    Vl_T09 decimal(18,4) NULL,
    Vl_T10 decimal(18,4) NULL,
    Vl_T11 decimal(18,4) NULL,
    Vl_T12 decimal(18,4) NULL,
    Vl_T13 decimal(18,4) NULL,
    Vl_T14 decimal(18,4) NULL,
    Vl_T15 decimal(18,4) NULL,
    Vl_T16 decimal(18,4) NULL,
    Vl_T17 decimal(18,4) NULL,
    Vl_T18 decimal(18,4) NULL,
    Vl_T19 decimal(18,4) NULL,
    Vl_T20 decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Movimento, No_Impressora, Qt_ContReducoes)
);

CREATE TABLE MapeamentoIdentificacaoRFIDAutomacao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_AutomacaoBomba int NOT NULL,
    Ds_IdentificadorCartao varchar(16) NOT NULL,
    No_PosicaoRegistro int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_AutomacaoBomba, Ds_IdentificadorCartao)
);

CREATE TABLE MDFe (
    Cd_PessoaUsuaria int NOT NULL,
    No_MDFe int NOT NULL,
    No_TipoEmitente int NULL,
    No_TipoTransportador int NULL,
    Dt_Saida datetime NULL,
    Qt_Documento int NULL,
    Qt_PesoCarga decimal(10,2) NULL,
    Vl_TotalCarga money NULL,
    Ds_Observacao varchar(500) NULL,
    Ds_Chave varchar(44) NULL,
    Ds_LoteAbertura varchar(30) NULL,
    Ds_LoteFechamento varchar(30) NULL,
    Ds_ProtocoloAbertura varchar(30) NULL,
    Ds_ProtocoloFechamento varchar(30) NULL,
    Ds_ProtocoloCancelamento varchar(30) NULL,
    Cd_VeiculoTracao int NULL,
    Cd_Motorista int NULL,
    Cd_Transportador int NULL,
    Cd_VeiculoReboque1 int NULL,
    Cd_VeiculoReboque2 int NULL,
    Cd_VeiculoReboque3 int NULL,
    No_Modal int NULL,
    No_TipoEmissao int NULL,
    No_StatusMDFe int NULL,
    Cd_CidadeOrigem int NULL,
    Cd_UfFim int NULL,
    Ic_Sincronizado bit NULL,
    Ds_XML varbinary(max) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Cd_PessoaContratante int NULL,
    Cd_PessoaSeguradora int NULL,
    No_ResponsavelSeguro int NULL,
    Ds_Apolice varchar(20) NULL,
    Ds_Averbacao varchar(40) NULL,
    Cd_ProdutoTransportador int NULL,
    No_UnidadeDeMedidaDoPeso int NULL,
    Ds_ProtocoloEncerramento varchar(30) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_MDFe)
);

CREATE TABLE MedicaoDeTanque (
    Cd_MedicaoDeTanque int NOT NULL,
    Cd_MedidorDeTanque int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_MedicaoDoTanque datetime NULL,
    Ic_RecebendoProduto bit NULL,
    Ic_Sincronizado bit NULL,
    No_Tanque int NULL,
    Qt_Litros decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_MedicaoDeTanque, Cd_MedidorDeTanque, Cd_PessoaUsuaria)
);

CREATE TABLE MedidaTanque (
    Ic_Sincronizado bit NULL,
    Qt_Centimetros decimal(18,4) NOT NULL,
    Qt_Litros decimal(18,4) NULL,
    Tp_MedidaTanque int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Qt_Centimetros, Tp_MedidaTanque)
);

CREATE TABLE MedidorDeTanque (
    Cd_MedidorDeTanque int NOT NULL,
    Cd_ModeloMedidorDeTanque int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Computador varchar(30) NULL,
    No_IP varchar(100) NULL,
    No_PortaAutomacao int NULL,
    No_PortaMedidor int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_MedidorDeTanque, Cd_PessoaUsuaria)
);

CREATE TABLE MensagemModuloSistema (
    Ds_Mensagem varchar(100) NULL,
    Ds_RespostaMensagem varchar(400) NULL,
    Ic_Concluido int NULL,
    Nm_Computador varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    Nm_ModuloSistema varchar(30) NULL
);

CREATE TABLE MenuTWC (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_MenuTWC int NOT NULL,
    Ds_CamposMenuTWC varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    Ic_Ativo bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_MenuTWC)
);

CREATE TABLE MFDAliquotas (
    Aliquota varchar(6) NULL,
    IDCodAliquota int NOT NULL,
    Indice int NULL,
    Ic_Sincronizado bit NULL,
    Tipo int NULL,
    PRIMARY KEY (IDCodAliquota)
);

CREATE TABLE MFDContribuintesPorLeitMF (
    CNPJ varchar(30) NOT NULL,
    CodificacaoGT varchar(20) NULL,
    contCOOLeitMF int NULL,
    contCRO int NULL,
    DataHoraProg datetime NULL,
    HoraInicioLeitMF datetime NULL,
    HorarioVerao int NULL,
    Ic_Sincronizado bit NULL,
    InscEstadual varchar(30) NULL,
    InscMunicipal varchar(30) NULL,
    Ordem int NULL,
    TipoImpressora varchar(5) NULL,
    UF varchar(2) NULL,
    ValorGT decimal(18,4) NULL,
    PRIMARY KEY (CNPJ)
);

CREATE TABLE MFDCuponsFiscais (
    Cancelado bit NULL,
    CNPJ_CPFConsumidor varchar(30) NULL,
    contCCF int NULL,
    contCOO int NOT NULL,
    contCRZ int NULL,
    CupomAdicional bit NULL,
    DescontoISSDesabilitado bit NULL,
    Endereco varchar(80) NULL,
    HoraInicio datetime NULL,
    Ic_Sincronizado bit NULL,
    Nome varchar(30) NULL,
    SomaPgto decimal(18,4) NULL,
    SubTotal decimal(18,4) NULL,
    TextoSuplementar varchar(max) NULL,
    Total decimal(18,4) NULL,
    Troco decimal(18,4) NULL,
    ValorAcrescimo decimal(18,4) NULL,
    ValorDesconto decimal(18,4) NULL,
    PRIMARY KEY (contCOO)
);

CREATE TABLE MFDIdentidadeECF (
    Ic_Sincronizado bit NULL,
    IDNumSerie varchar(30) NOT NULL,
    Marca varchar(30) NULL,
    Modelo varchar(30) NULL,
    Tipo varchar(7) NULL,
    PRIMARY KEY (IDNumSerie)
);

CREATE TABLE MFDItensCadastrados (
    Codigo varchar(50) NOT NULL,
    Descricao varchar(255) NULL,
    Ic_Sincronizado bit NULL,
    IDCodigoItem int NULL,
    UnidMedida varchar(3) NULL,
    PRIMARY KEY (Codigo)
);

CREATE TABLE MFDItensPorCupom (
    AcresDescPosterior int NULL,
    Cancelado bit NULL,
    CodigoItem int NULL,
    contCOOCupom int NOT NULL,
    HoraInicioCupom datetime NULL,
    Ic_Sincronizado bit NULL,
    Ordem int NOT NULL,
    Quantidade real NULL,
    SituacaoTributaria int NULL,
    ValorAcrescimo decimal(18,4) NULL,
    ValorDesconto decimal(18,4) NULL,
    ValorPosterior decimal(18,4) NULL,
    ValorTotal decimal(18,4) NULL,
    ValorUnitario decimal(18,4) NULL,
    PRIMARY KEY (Ordem, contCOOCupom)
);

CREATE TABLE MFDLeiturasX_ReducoesZ (
    contCCF_CBP int NULL,
    contCDC int NULL,
    contCFC_BPC int NULL,
    contCFD int NULL,
    contCOO int NOT NULL,
    contCRO int NULL,
    contCRZ int NULL,
    contGNF int NULL,
    contGRG int NULL,
    contNFC int NULL,
    DataReferencia datetime NULL,
    HoraInicio datetime NULL,
    Ic_Sincronizado bit NULL,
    indNCN int NULL,
    mfdNumSerie varchar(255) NULL,
    mfdRestante int NULL,
    tempoEmitindoFiscal datetime NULL,
    tempoOperacional datetime NULL,
    TipoImpressora varchar(5) NULL,
    totalAcresICMS decimal(18,4) NULL,
    totalAcresISSQN decimal(18,4) NULL,
    totalAcresNF decimal(18,4) NULL,
    totalCancICMS decimal(18,4) NULL,
    totalCancISSQN decimal(18,4) NULL,
    totalCancNF decimal(18,4) NULL,
    totalDescICMS decimal(18,4) NULL,
    totalDescISSQN decimal(18,4) NULL,
    totalDescNF decimal(18,4) NULL,
    totalGT decimal(18,4) NULL,
    totalImpostoICMS decimal(18,4) NULL,
    totalImpostoISSQN decimal(18,4) NULL,
    totalIsencaoICMS decimal(18,4) NULL,
    totalIsencaoISSQN decimal(18,4) NULL,
    totalISSQN decimal(18,4) NULL,
    totalNaoIncidenciaICMS decimal(18,4) NULL,
    totalNaoIncidenciaISSQN decimal(18,4) NULL,
    totalParciaisICMS decimal(18,4) NULL,
    totalParciaisISSQN decimal(18,4) NULL,
    totalSubstTributariaICMS decimal(18,4) NULL,
    totalSubstTributariaISSQN decimal(18,4) NULL,
    totalTroco decimal(18,4) NULL,
    totalVB decimal(18,4) NULL,
    totalVendaLiquida decimal(18,4) NULL,
    PRIMARY KEY (contCOO)
);

CREATE TABLE ModeloBomba (
    Cd_FabricanteBomba int NULL,
    Cd_ModeloBomba int NOT NULL,
    Ds_ModeloBomba varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    No_TipoBomba int NULL,
    Nm_ModeloBomba varchar(150) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ModeloBomba)
);

CREATE TABLE ModeloECF (
    Cd_ModeloECF int NOT NULL,
    Ds_ModeloECF varchar(20) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ModeloECF)
);

CREATE TABLE ModeloMedidorDeTanque (
    Cd_ModeloMedidorDeTanque int NOT NULL,
    Ds_ModeloMedidorDeTanque varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ModeloMedidorDeTanque)
);

CREATE TABLE ModoAutorizacaoRecebimento (
    Cd_ModoAutorizacaoRecebimento int NOT NULL,
    Ds_CaminhoRequisicao varchar(50) NULL,
    Ds_CaminhoResposta varchar(50) NULL,
    Ds_ModoAutorizacaoRecebimento varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_ModoAutorizacaoRecebimento)
);

CREATE TABLE ModuloSistema (
    IdModuloSistema int NOT NULL,
    NmModuloSistema varchar(40) NULL,
    PRIMARY KEY (IdModuloSistema)
);

CREATE TABLE Monitoramento (
    DtUltimaExecucaoGAB datetime NULL,
    DtUltimaSincronizacao datetime NULL,
    DtUltimBackupLocal datetime NULL,
    DtUltimoBackupEspelho1 datetime NULL,
    DtUltimoBackupEspelho2 datetime NULL,
    DtUltimoBackupNuvemNaoConfirmado datetime NULL,
    DtUltimoExecucaoAgente datetime NULL,
    IdCliente int NOT NULL,
    DtUltimaSincronizacaoSemErro datetime NULL,
    IcResultadoUltimaSincronizacao bit NULL,
    PRIMARY KEY (IdCliente)
);

CREATE TABLE MotivoRejeicaoEDI (
    DsMotivoRejeicao varchar(30) NULL,
    IdMotivoRejeicao int NULL
);

CREATE TABLE Motorista (
    Cd_Pessoa int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_Pessoa)
);

CREATE TABLE MovimentoDiarioRecebivelCartao (
    Cd_AdministradoraCartao int NOT NULL,
    Cd_BandeiraCartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_Atualizar bit NULL,
    Ic_Sincronizado bit NULL,
    Vl_AjusteRecebimento decimal(18,4) NULL,
    Vl_AjusteVenda decimal(18,4) NULL,
    Vl_DescontoRecebimento decimal(18,4) NULL,
    Vl_DescontoVenda decimal(18,4) NULL,
    Vl_JurosAntecipacaoRecebimento decimal(18,4) NULL,
    Vl_JurosAntecipacaoVenda decimal(18,4) NULL,
    Vl_RecebidoSemVenda decimal(18,4) NULL,
    Vl_SaldoFinal decimal(18,4) NULL,
    Vl_SaldoInicial decimal(18,4) NULL,
    Vl_TotalRecebidoAntecipado decimal(18,4) NULL,
    Vl_TotalRecebidoNaData decimal(18,4) NULL,
    Vl_Venda decimal(18,4) NULL,
    PRIMARY KEY (Cd_AdministradoraCartao, Cd_BandeiraCartao, Cd_PessoaUsuaria, Dt_Movimento)
);

CREATE TABLE NaturezaProduto (
    Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao int NULL,
    Cd_CFOPCompraConsumoEstadual varchar(4) NULL,
    Cd_CFOPCompraConsumoInterestadual varchar(4) NULL,
    Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual int NULL,
    Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual int NULL,
    Cd_CFOPCompraEstadual varchar(4) NULL,
    Cd_CFOPCompraInterestadual varchar(4) NULL,
    Cd_CFOPCompRemessaConsertoInterestadual varchar(4) NULL,
    Cd_CFOPDevolucaoConsignacaoEstadual int NULL,
    Cd_CFOPDevolucaoConsignacaoIntestadual int NULL,
    Cd_CFOPDevolucaoEstadual varchar(4) NULL,
    Cd_CFOPDevolucaoInterestadual varchar(4) NULL,
    Cd_CFOPDevolucaoRemessaGarantiaEstadual varchar(4) NULL,
    Cd_CFOPDevolucaoRemessaGarantiaInterestadual varchar(4) NULL,
    Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual varchar(4) NULL,
    Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual varchar(4) NULL,
    Cd_CFOPNotaCupomEstadual varchar(4) NULL,
    Cd_CFOPNotaCupomInterestadual varchar(4) NULL,
    Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual int NULL,
    Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual int NULL,
    Cd_CFOPRemessaConsertoEstadual varchar(4) NULL,
    Cd_CFOPRemessaConsertoInterestadual varchar(4) NULL,
    Cd_CFOPRemessaConsignacaoEstadual int NULL,
    Cd_CFOPRemessaConsignacaoIntestadual int NULL,
    Cd_CFOPRemessaDeBemPorComodatoEstadual int NULL,
    Cd_CFOPRemessaDeBemPorComodatoInterestadual int NULL,
    Cd_CFOPSimplesRemessaEstadual varchar(4) NULL,
    Cd_CFOPSimplesRemessaInterestadual varchar(4) NULL,
    Cd_CFOPTransferenciaEntreFiliaisEstadual varchar(4) NULL,
    Cd_CFOPTransferenciaEntreFiliaisInterestadual varchar(4) NULL,
    Cd_CFOPTrocaProdutoEstadual varchar(4) NULL,
    Cd_CFOPTrocaProdutoInterestadual varchar(4) NULL,
    Cd_CFOPVendaAntecipadaEstadual int NULL,
    Cd_CFOPVendaAntecipadaInterestadual int NULL,
    Cd_CFOPVendaEstadual varchar(4) NULL,
    Cd_CFOPVendaInterestadual varchar(4) NULL,
    Cd_CompCFOPCompraEstadual varchar(4) NULL,
    Cd_CompCFOPCompraInterestadual varchar(4) NULL,
    Cd_CompCFOPDevolucaoEstadual varchar(4) NULL,
    Cd_CompCFOPDevolucaoInterestadual varchar(4) NULL,
    Cd_CompCFOPNotaCupomEstadual varchar(4) NULL,
    Cd_CompCFOPNotaCupomInterestadual varchar(4) NULL,
    Cd_CompCFOPRemessaConsertoEstadual varchar(4) NULL,
    Cd_CompCFOPSimplesRemessaEstadual varchar(4) NULL,
    Cd_CompCFOPSimplesRemessaInterestadual varchar(4) NULL,
    Cd_CompCFOPVendaEstadual varchar(4) NULL,
    Cd_CompCFOPVendaInterestadual varchar(4) NULL,
    Cd_Natureza int NOT NULL,
    Ic_DestacarIcmsST bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Natureza varchar(30) NULL,
    No_SitTributaria varchar(4) NULL,
    Cd_CFOPComodatoEstadual varchar(4) NULL,
    Cd_CFOPComodatoInterestadual varchar(4) NULL,
    Cd_CFOPOutrasSaidasNaoEspecificadasEstadual varchar(4) NULL,
    Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual varchar(4) NULL,
    Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual varchar(4) NULL,
    Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual varchar(4) NULL,
    Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual varchar(4) NULL,
    Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual varchar(4) NULL,
    Cd_CFOPRetornoDeMercadoriaEstadual varchar(4) NULL,
    Cd_CFOPRetornoDeMercadoriaInterestadual varchar(4) NULL,
    Cd_CFOPSubstituicaoEmGarantiaEstadual varchar(4) NULL,
    Cd_CFOPSubstituicaoEmGarantiaInterestadual varchar(4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Natureza)
);

CREATE TABLE NCMCapitulo (
    Cd_NCMCapitulo int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_NCMCapitulo)
);

CREATE TABLE NCMCapituloCEST (
    Cd_CEST varchar(7) NOT NULL,
    Cd_NCMCapitulo int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST, Cd_NCMCapitulo)
);

CREATE TABLE NCMItem (
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMItem int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubPosicao)
);

CREATE TABLE NCMItemCEST (
    Cd_CEST varchar(7) NOT NULL,
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMItem int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubPosicao)
);

CREATE TABLE NCMPosicao (
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_NCMCapitulo, Cd_NCMPosicao)
);

CREATE TABLE NCMPosicaoCEST (
    Cd_CEST varchar(7) NOT NULL,
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST, Cd_NCMCapitulo, Cd_NCMPosicao)
);

CREATE TABLE NCMSubItem (
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMItem int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubItem int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ds_NCM varchar(8) NULL,
    Ic_Sincronizado bit NULL,
    Nm_NCMSubItem varchar(600) NULL,
    Dt_Inicio date NULL,
    Dt_Fim date NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubItem, Cd_NCMSubPosicao)
);

CREATE TABLE NCMSubItemCEST (
    Cd_CEST varchar(7) NOT NULL,
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMItem int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubItem int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubItem, Cd_NCMSubPosicao)
);

CREATE TABLE NCMSubPosicao (
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao)
);

CREATE TABLE NCMSubPosicaoCEST (
    Cd_CEST varchar(7) NOT NULL,
    Cd_NCMCapitulo int NOT NULL,
    Cd_NCMPosicao int NOT NULL,
    Cd_NCMSubPosicao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_CEST, Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao)
);

CREATE TABLE NegociacaoDePreco (
    Cd_Cliente int NULL,
    Cd_GrupoCliente int NULL,
    Cd_NegociacaoDePreco int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoVenda int NULL,
    Ic_Ativo bit NULL,
    Ic_Sincronizado bit NULL,
    No_PublicoAlvo int NULL,
    Ic_ExigirIdentificacaoDoClienteNoAbastecimento bit NULL,
    Ic_AceitarProgramaFidelidadeAdministradora bit NULL,
    PRIMARY KEY (Cd_NegociacaoDePreco, Cd_PessoaUsuaria)
);

CREATE TABLE NegociacaoDePrecoProduto (
    Cd_NegociacaoDePreco int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_TipoNegociacao int NULL,
    Vl_Negociacao decimal(18,4) NULL,
    Vl_Preco decimal(18,4) NULL,
    PRIMARY KEY (Cd_NegociacaoDePreco, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE NFeCTe (
    Cd_PessoaEmitente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCTe int NOT NULL,
    Ds_ChaveNFe varchar(44) NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CTe int NOT NULL,
    Vl_NFe decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaEmitente, Cd_PessoaUsuaria, Cd_TipoCTe, Ds_ChaveNFe, No_CTe)
);

CREATE TABLE NfeMDFe (
    Cd_PessoaUsuaria int NOT NULL,
    No_MDFe int NOT NULL,
    Ds_ChaveNFe varchar(44) NOT NULL,
    Vl_NFe money NULL,
    Cd_CidadeDescarga int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_MDFe, Ds_ChaveNFe)
);

CREATE TABLE NotaEntrada (
    Cd_Cfop varchar(4) NULL,
    Cd_ForFrete int NULL,
    Cd_Fornecedor int NOT NULL,
    Cd_Operacao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF int NOT NULL,
    Cd_Veiculo1 varchar(8) NULL,
    Cd_Veiculo2 varchar(8) NULL,
    Ds_ChaveNfe varchar(44) NULL,
    Ds_Serie varchar(3) NULL,
    Dt_Emissao datetime NULL,
    Dt_Entrega datetime NULL,
    Dt_Saida datetime NULL,
    Ic_Concluido bit NULL,
    Ic_NotaAvulsa bit NULL,
    Ic_Sincronizado bit NULL,
    No_ConhFrete varchar(11) NULL,
    No_Despesa int NULL,
    No_Entrada int NULL,
    No_Nota int NOT NULL,
    No_TipoEntrada int NULL,
    No_TipoFrete int NULL,
    Vl_AcrescimoGeral decimal(18,4) NULL,
    Vl_BasCalIcms decimal(18,4) NULL,
    Vl_BasCalIcmsST decimal(18,4) NULL,
    Vl_BCCofins decimal(18,4) NULL,
    Vl_BCPis decimal(18,4) NULL,
    Vl_DescontoGeral decimal(18,4) NULL,
    Vl_Frete decimal(18,4) NULL,
    Vl_FreteCTRC decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_IcmsST decimal(18,4) NULL,
    Vl_IPI decimal(18,4) NULL,
    Vl_OutrasDespesas decimal(18,4) NULL,
    Vl_Seguro decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Vl_TotProd decimal(18,4) NULL,
    Ds_ChaveNfeOrigem varchar(44) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_ProtocoloCancelamento varchar(30) NULL,
    Ds_ProtocoloNfe varchar(30) NULL,
    Ic_Cancelada bit NULL,
    Nm_Observacao varchar(5000) NULL,
    No_StatusNFe int NULL,
    Vl_FCP decimal(18,4) NULL,
    Vl_FCPST decimal(18,4) NULL,
    Vl_FCPSTRet decimal(18,4) NULL,
    Ds_MesAnoReferencia varchar(7) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Fornecedor, Cd_PessoaUsuaria, Cd_TipoNF, No_Nota)
);

CREATE TABLE NotaSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF int NOT NULL,
    No_Nota bigint NOT NULL,
    Cd_Caixa int NULL,
    Cd_Cfop varchar(7) NULL,
    Cd_ContaAReceber int NULL,
    Cd_Operacao int NULL,
    Cd_Pessoa int NULL,
    Cd_SequencialNota int NULL,
    Cd_Transportador int NULL,
    Cd_Veiculo varchar(8) NULL,
    Ds_ChaveNfe varchar(50) NULL,
    Ds_ChaveNfeOrigem varchar(44) NULL,
    Ds_ImpostoIBPT varchar(250) NULL,
    Ds_LoteSefaz varchar(30) NULL,
    Ds_MotivoRejeicao varchar(500) NULL,
    Ds_ProtocoloCancelamento varchar(30) NULL,
    Ds_ProtocoloNfe varchar(30) NULL,
    Dt_Emissao datetime NULL,
    Dt_Saida datetime NULL,
    Dt_Vencimento datetime NULL,
    Fl_FatUnicoCupom bit NULL,
    Fl_FatVariosCupons bit NULL,
    Fl_NfServicosDeCupom bit NULL,
    Hr_Emissao varchar(8) NULL,
    Ic_Cancelada bit NULL,
    Ic_Concluido bit NULL,
    Ic_DestacadoIcmsST int NULL,
    Ic_Sincronizado bit NULL,
    Nm_IdCliente varchar(60) NULL,
    Nm_Observacao varchar(5000) NULL,
    No_ChecksumPAF int NULL,
    No_CupomFinal int NULL,
    No_Km int NULL,
    No_StatusNFe int NULL,
    Tx_Iss decimal(18,4) NULL,
    Vl_Acrescimo decimal(18,4) NULL,
    Vl_BasCalIcms decimal(18,4) NULL,
    Vl_BasCalIcmsST decimal(18,4) NULL,
    Vl_BasCalIss decimal(18,4) NULL,
    Vl_BaseCalculoIcmsStAnterior decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_Frete decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_IcmsST decimal(18,4) NULL,
    Vl_IcmsStAnterior decimal(18,4) NULL,
    Vl_IPI decimal(18,4) NULL,
    Vl_Isentas decimal(18,4) NULL,
    Vl_Iss decimal(18,4) NULL,
    Vl_IssRetido decimal(18,4) NULL,
    Vl_OutrasDespesas decimal(18,4) NULL,
    Vl_Seguro decimal(18,4) NULL,
    Vl_SubTrib decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Vl_TotalLiquido decimal(18,4) NULL,
    Vl_TotProd decimal(18,4) NULL,
    Vl_TotSer decimal(18,4) NULL,
    Cd_CartaoFidelidade int NULL,
    Cd_TipoVenda int NULL,
    Cd_Vendedor int NULL,
    Id_Empenho varchar(18) NULL,
    Dt_LimiteTransmissaoNf datetime NULL,
    Dt_Faturamento date NULL,
    Ds_SerieComputador varchar(50) NULL,
    No_AndamentoVenda int NULL,
    Cd_CaixaOrigem int NULL,
    Ic_FazerEntrega bit NULL,
    No_AndamentoEntrega int NULL,
    No_SenhaChamadaCliente int NULL,
    Vl_Entrega decimal(18,4) NULL,
    Tx_Desconto decimal(18,4) NULL,
    Ic_ParaViagem bit NULL,
    No_TipoPessoa int NULL,
    Ds_XML varbinary(max) NULL,
    Ic_Faturado bit NULL,
    Ds_MesAnoReferencia varchar(7) NULL,
    Dt_EfetuadoFaturamento date NULL,
    No_KmAnterior int NULL,
    Qt_MediaKmPorLitro money NULL,
    Qt_KmRodado money NULL,
    No_Requisicao int NULL,
    Nm_Motorista varchar(100) NULL,
    Ds_Pedido varchar(30) NULL,
    Nm_Computador varchar(100) NULL,
    No_ModalidadeDoFrete int NULL,
    Ds_EspecieDoVolumeTransportado varchar(60) NULL,
    Qt_VolumeTransportado bigint NULL,
    Qt_PesoLiquido float NULL,
    Qt_PesoBruto float NULL,
    Ds_ChaveDaNotaSubstituta varchar(44) NULL,
    Cd_Destinatario int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Ic_ConcluidoVenda bit NULL,
    Cd_Cliente int NULL,
    Cd_Fornecedor int NULL,
    Dt_Entrega datetime NULL,
    Dt_Movimento datetime NULL,
    Ic_Excluido bit NULL,
    NmIdCliente varchar(60) NULL,
    NmObservacao varchar(5000) NULL,
    No_CupomFiscal bigint NULL,
    No_Impressora bigint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota)
);

CREATE TABLE ObservacaoInventarioEstoque (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ds_Observacao varchar(100) NULL,
    Dt_Referencia date NOT NULL,
    Ic_Sincronizado bit NULL,
    Vl_IcmsARecuperar decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Dt_Referencia)
);

CREATE TABLE OperacaoTEF (
    Cd_TipoRecebimento int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Rede varchar(30) NOT NULL,
    No_TipoTransacao int NOT NULL,
    PRIMARY KEY (Nm_Rede, No_TipoTransacao)
);

CREATE TABLE PAF_Bomba (
    Cd_Bomba int NULL,
    Cd_Identificador int NULL
);

CREATE TABLE PAF_Identificador (
    Cd_Identificador int NULL,
    Ds_Identificador varchar(255) NULL
);

CREATE TABLE PAF_LacreBomba (
    Cd_Bomba int NOT NULL,
    Cd_LacreBomba int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_LacreBomba varchar(20) NULL,
    Dt_AplicacaoLacreBomba datetime NULL,
    Dt_CadastroLacreBomba datetime NULL,
    Ic_Sincronizado bit NULL,
    CheckSum int NULL,
    PRIMARY KEY (Cd_Bomba, Cd_LacreBomba, Cd_PessoaUsuaria)
);

CREATE TABLE PAFECF (
    Dt_Instalacao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Release int NOT NULL,
    No_Versao int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (No_Release, No_Versao)
);

CREATE TABLE Pagamento (
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Pagamento datetime NULL,
    Ic_Sincronizado bit NULL,
    No_PagamentoDe int NULL,
    No_PagamentoPor int NULL,
    Vl_MoraOuMulta decimal(18,4) NULL,
    Vl_Pagamento decimal(18,4) NULL,
    Vl_Principal decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_PessoaUsuaria)
);

CREATE TABLE PagamentoDeConta (
    Cd_Funcionario int NULL,
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_ContasAPagar int NOT NULL,
    Cd_Pessoa int NULL,
    Dt_Lancamento datetime NULL,
    No_CheckSumPAF int NULL,
    No_LancamentoCcPessoa int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_PessoaUsuaria, No_ContasAPagar)
);

CREATE TABLE PagamentoDeDespesa (
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Despesa int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_PessoaUsuaria, No_Despesa)
);

CREATE TABLE PagamentoPorCaixa (
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lancamento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCaixaGeral int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoCaixaGeral)
);

CREATE TABLE PagamentoPorCNAB240 (
    Cd_ArquivoCNAB240 int NOT NULL,
    Cd_LoteArquivoCNAB240 int NOT NULL,
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    No_RegistroLoteArquivoCNAB240 int NOT NULL,
    PRIMARY KEY (Cd_ArquivoCNAB240, Cd_LoteArquivoCNAB240, Cd_Pagamento, Cd_PessoaUsuaria, No_RegistroLoteArquivoCNAB240)
);

CREATE TABLE PagamentoPorLanCcBancaria (
    Cd_Pagamento int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LanCcBancaria int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_PessoaUsuaria, No_LanCcBancaria)
);

CREATE TABLE PagamentoPorLanCcPessoa (
    Cd_Pagamento int NOT NULL,
    Cd_Pessoa int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lancamento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCcPessoa int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pagamento, Cd_Pessoa, Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoCcPessoa)
);

CREATE TABLE Parametro (
    Ic_UtilizaSinconizacaoDoBancoDeDados bit NULL,
    No_BD int NULL,
    No_UltimaAtualizacao int NULL,
    No_UltimaAtualizacaoEnviada bigint NULL,
    No_UltimaAtualizacaoRecebida bigint NULL,
    No_UltimaCorrecaoAplicada int NULL,
    No_UltimaExclusaoLidaLocalProcessadaServidor bigint NULL,
    No_UltimaExclusaoLidaServidorProcessadaLocal bigint NULL,
    No_VersaoBD int NULL,
    No_VersaoMinimaNfe int NULL,
    No_VersaoMinimaPermitidaPDV int NULL,
    No_VersaoMinimaPermitidaRetFiscal int NULL,
    No_VersaoMinimaPermitidaRetGerencial int NULL,
    No_VersaoMinimaPermitidaSincronizador int NULL,
    No_VersaoMinimaPermitidaPDV5 int NULL,
    No_VersaoMinimaPermitidaRetGerencial5 int NULL,
    Ic_PermitirSomenteCaixaSequencial1 bit NULL,
    Ic_UtilizaGatecash bit NULL,
    No_VersaoMinimaPermitidaGAB int NULL,
    Ic_UtilizaSincronizacaoAdministradoraFidelidade bit NULL
);

CREATE TABLE ParametroAlmoxarifado (
    Cd_AlmoxarifadoCompraInsumo int NULL,
    Cd_AlmoxarifadoCompraRevenda int NULL,
    Cd_AlmoxarifadoEntradaProducao int NULL,
    Cd_AlmoxarifadoSaidaInsumoProducao int NULL,
    Cd_AlmoxarifadoVendaCfOuNfce int NULL,
    Cd_AlmoxarifadoVendaNfe int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroBoleto (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoRecebimentoBaixaBoleto int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroColetaDeSangria (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroConciliadoraCartao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ConciliadoraCartao int NULL,
    Ds_EmpresaNaConciliadora varchar(10) NULL,
    Ds_SenhaNaConciliadora varchar(10) NULL,
    Ds_ChaveAPI varchar(40) NULL,
    Ds_Estabelecimento varchar(10) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroContaGerencial (
    Cd_ContaAPagar int NULL,
    Cd_ContaAReceber int NULL,
    Cd_ContaAReceberAFaturar int NULL,
    Cd_ContaAtivoImobilizado int NULL,
    Cd_ContaCaixa int NULL,
    Cd_ContaCartaFreteAFaturar int NULL,
    Cd_ContaChequeEmCarteira int NULL,
    Cd_ContaChequeTrocoEmitido int NULL,
    Cd_ContaDespesaPerdaEstoque int NULL,
    Cd_ContaDiferencaCaixa int NULL,
    Cd_ContaEstoque int NULL,
    Cd_ContaHaverCliente int NULL,
    Cd_ContaLucroAcumulado int NULL,
    Cd_ContaPrejuizoAcumulado int NULL,
    Cd_ContaReceitaSobraEstoque int NULL,
    Cd_ContaValeAFaturar int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroCurvaABC (
    Cd_ParametroCurvaABC int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ParametroCurvaABC varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    Tx_AcumuladoA int NULL,
    Tx_AcumuladoB int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ParametroCurvaABC, Cd_PessoaUsuaria)
);

CREATE TABLE ParametroEDI (
    DsComplementoCaminhoArquivosEDI varchar(50) NULL,
    IdAdministradoraCartao int NOT NULL,
    IdCliente int NULL,
    NoEstabelecimento int NOT NULL,
    NoLeiauteImportacaoEDI int NULL,
    PRIMARY KEY (IdAdministradoraCartao, NoEstabelecimento)
);

CREATE TABLE ParametroEMail (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_EmailEnvioNfe varchar(50) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroEmpresaUsuaria (
    Cd_ParametroEmpresaUsuaria int IDENTITY(1,1) NOT NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_TipoParametroEmpresaUsuaria int NULL,
    Ds_ValorParametroEmpresaUsuaria varchar(50) NULL,
    Dt_InicioVigencia datetime NULL,
    Dt_FinalVigencia datetime NULL,
    PRIMARY KEY (Cd_ParametroEmpresaUsuaria)
);

CREATE TABLE ParametroExtratoEletronicoVendaCartaoEDI (
    Cd_BandeiraCartao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_InicioUtilizacao datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_AdministradoraCartao varchar(150) NOT NULL,
    Nm_Bandeira varchar(25) NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Nm_AdministradoraCartao, Nm_Bandeira)
);

CREATE TABLE ParametroImpressora (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_PortaOuIP varchar(15) NULL,
    Ds_Serie varchar(50) NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Computador varchar(100) NOT NULL,
    No_BDFezAtualizacao int NULL,
    No_ModeloImpressora int NULL,
    No_TipoImpresso varchar(18) NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_Serie, Nm_Computador, No_TipoImpresso)
);

CREATE TABLE ParametroIntegracao (
    Cd_CondPagVendaACredito int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoIntegracao int NULL,
    Ds_Conexao varchar(400) NULL,
    Ds_DB varchar(100) NULL,
    Ds_Login varchar(30) NULL,
    Ds_Senha varchar(30) NULL,
    Ds_Servidor varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    Id_Empresa int NULL,
    No_Porta int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroLmc (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ds_Observacao varchar(250) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ParametroModoControleVendaCartao (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Final datetime NULL,
    Dt_Inicial datetime NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_ModoControleVendaCartao int NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_ModoControleVendaCartao)
);

CREATE TABLE ParametroPortalCliente (
    Cd_PessoaUsuaria int NOT NULL,
    Id_ConexaoControlador int NULL,
    Nm_ApelidoPortalCliente varchar(10) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroProgramaFidelidade (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_EmailContatoSite varchar(200) NULL,
    Ds_TextoSobreDoSite varchar(8000) NULL,
    Ic_IdentificarClienteBiometriaDigital bit NULL,
    Ic_IdentificarClientePorCartaoCodBarras bit NULL,
    Ic_IdentificarClientePorCartaoTarjaMagnetica bit NULL,
    Ic_IdentificarClientePorCpfESenha bit NULL,
    Ic_IdentificarClientePorEtiquetaRFID bit NULL,
    No_TipoContaFidelidade int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroProgramaFidelidadeAdministradora (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NOT NULL,
    Ic_AceitoEmRecebimentoCartaoPOS bit NULL,
    Ic_AceitoEmRecebimentoCartaoTEF bit NULL,
    Ic_AceitoEmRecebimentoCheque bit NULL,
    Ic_AceitoEmRecebimentoDinheiro bit NULL,
    No_RegraAcumulo int NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora)
);

CREATE TABLE ParametroRecebimentoTEF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoRecebimento int NULL,
    Ic_Sincronizado bit NULL,
    Nm_Adquirente varchar(25) NOT NULL,
    Nm_Bandeira varchar(25) NOT NULL,
    No_BDFezAtualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Nm_Adquirente, Nm_Bandeira)
);

CREATE TABLE ParametroSpedPisCofins (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_IdentificacaoContaContabilA170 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC381 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC385 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC481 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC485 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC501 varchar(30) NULL,
    Ds_IdentificacaoContaContabilC505 varchar(30) NULL,
    Ds_IdentificacaoContaContabilD501 varchar(30) NULL,
    Ds_IdentificacaoContaContabilD505 varchar(30) NULL,
    Ds_IdentificacaoContaContabilF550 varchar(30) NULL,
    Ds_IdentificacaoContaContabilM400 varchar(30) NULL,
    Ds_IdentificacaoContaContabilM410 varchar(30) NULL,
    Ds_IdentificacaoContaContabilM800 varchar(30) NULL,
    Ds_IdentificacaoContaContabilM810 varchar(30) NULL,
    Ds_IdentificacaoContaContabilD101 varchar(30) NULL,
    Ds_IdentificacaoContaContabilD105 varchar(30) NULL,
    Ds_IdentificacaoContaContabilD100 varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParametroSpedPisCofinsCfop (
    Cd_Cfop int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_IdentificacaoContaContabil varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_Cfop, Cd_PessoaUsuaria)
);

CREATE TABLE ParametroTEF (
    DsLoja varchar(20) NULL,
    IdCliente int NOT NULL,
    IdTefHouse int NOT NULL,
    PRIMARY KEY (IdCliente, IdTefHouse)
);

CREATE TABLE ParametroTerminalTEF (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_CaminhoArquivosTerminalTEF varchar(200) NULL,
    Ds_MensgaemInicialTerminalTEF varchar(20) NULL,
    No_PortaServidorDeTerminalTEF int NULL,
    No_TimeOutTerminalTEF int NULL,
    Qt_MaximoConexoesSimultaneas int NULL,
    Ic_PermitidoPreAbastecimento bit NULL,
    No_ModoIdentificarFrentista int NULL,
    No_ModoIdentificarCaixa int NULL,
    Ds_ServidorSitef varchar(100) NULL,
    Qt_TempoMaximoMinutosMostrarAbastecimento int NULL,
    Qt_MaximaDeParcelas int NULL,
    No_TipoParcelamento int NULL,
    No_TipoRecebimentoAceito int NULL,
    Ds_Loja varchar(20) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria)
);

CREATE TABLE ParcelaComprovanteDeVendaEDI (
    DtCreditoParcela date NULL,
    IdAdministradoraCartao int NULL,
    IdArquivoEDI int NULL,
    IdComprovanteVenda bigint NULL,
    IdResumoDeVenda bigint NULL,
    NoEstabelecimento int NULL,
    NoParcela int NULL,
    VlDesconto decimal(18,4) NULL,
    VlLiquido decimal(18,4) NULL,
    VlParcela decimal(18,4) NULL
);

CREATE TABLE ParcelaFechamentoCartaoBandeira (
    Cd_BandeiraCartao int NOT NULL,
    Cd_FechamentoCartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SeqDespesa int NULL,
    Dt_CreditoBanco date NULL,
    Ic_Sincronizado bit NULL,
    No_ItemDespesa int NULL,
    No_LanCcBancaria int NULL,
    No_Parcela int NOT NULL,
    Vl_Venda decimal(18,4) NULL,
    Cd_RecebivelCartao int NULL,
    Cd_BaixaRecebivelCartao int NULL,
    PRIMARY KEY (Cd_BandeiraCartao, Cd_FechamentoCartao, Cd_PessoaUsuaria, No_Parcela)
);

CREATE TABLE PercursoMDFe (
    Cd_PessoaUsuaria int NOT NULL,
    No_MDFe int NOT NULL,
    Cd_Cidade int NOT NULL,
    No_SequenciaPercursoEntrega int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_MDFe, Cd_Cidade)
);

CREATE TABLE PerdaComunicacaoBico (
    Cd_Bico int NOT NULL,
    Cd_PerdaComunicacaoBico int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_InicioPerda datetime NULL,
    Dt_RetornoComunicacao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_AndamentoImpressao int NULL,
    No_AndamentoRegistro int NULL,
    No_CooRelAlertaComunicacao int NULL,
    No_CooRelPerdaComunicacao int NULL,
    No_CooRelRetornoComunicacao int NULL,
    No_EncerrantePerda float NULL,
    No_EncerranteRetono float NULL,
    No_ImpressoraRelAlertaComunicacao int NULL,
    No_ImpressoraRelPerdaComunicacao int NULL,
    No_ImpressoraRelRetornoComunicacao int NULL,
    PRIMARY KEY (Cd_Bico, Cd_PerdaComunicacaoBico, Cd_PessoaUsuaria)
);

CREATE TABLE Pessoa (
    Cd_Bairro int NULL,
    Cd_BairroCob int NULL,
    Cd_CgcCpf varchar(18) NULL,
    Cd_Cidade int NULL,
    Cd_CidadeCob int NULL,
    Cd_Ep varchar(9) NULL,
    Cd_EpCob varchar(9) NULL,
    Cd_IEstRg varchar(25) NULL,
    Cd_IMunicipal varchar(14) NULL,
    Cd_Pessoa int NOT NULL,
    Cd_Telefone varchar(59) NULL,
    Cd_TipoLogradouro int NULL,
    Cd_TipoLogradouroCob int NULL,
    Cd_UF int NULL,
    Cd_UfCob int NULL,
    Ds_Complemento varchar(60) NULL,
    Ds_ComplementoCob varchar(60) NULL,
    Dt_FundNasc datetime NULL,
    Dt_Inclusao datetime NULL,
    Fl_IssRetido bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Fantasia varchar(45) NULL,
    Nm_Filiacao varchar(60) NULL,
    Nm_Logradouro varchar(100) NULL,
    Nm_LogradouroCob varchar(100) NULL,
    Nm_Pessoa varchar(100) NULL,
    No_ChecksumPAF int NULL,
    No_Imovel int NULL,
    No_ImovelCob int NULL,
    No_TipoPessoa int NULL,
    Ds_PontoDeReferencia varchar(300) NULL,
    Nm_EMail varchar(200) NULL,
    Im_Pessoa image NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Cd_Pessoa)
);

CREATE TABLE PessoaIntegracao (
    Cd_Operador int NULL,
    Cd_Pessoa int NOT NULL,
    Cd_PessoaIntegracao int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_Pessoa)
);

CREATE TABLE PontoFuncionario (
    Cd_Funcionario int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Entrada1 datetime NULL,
    Dt_Entrada2 datetime NULL,
    Dt_Ponto datetime NOT NULL,
    Dt_Saida1 datetime NULL,
    Dt_Saida2 datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ProximoAndamento int NULL,
    Qt_MinutosDevidosNaEscala int NULL,
    Qt_MinutosIntervaloDiluido int NULL,
    Qt_MinutosPermanenciaEmpresa int NULL,
    Qt_MinutosTrabalhado int NULL,
    Qt_SaldoParaBancoHoras int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Funcionario, Cd_PessoaUsuaria, Dt_Ponto)
);

CREATE TABLE PonVen (
    Cd_Caixa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_PonVen int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_PonVen varchar(30) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_PonVen)
);

CREATE TABLE PrecoProduto (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Vl_Preco decimal(13,3) NULL,
    Dt_UltimaEdicao datetime NULL,
    Cd_UsuarioUltimaEdicao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ProcessoContaGerencial (
    Cd_ProcessoContaGerencial int NOT NULL,
    Ds_ProcessoContaGerencial varchar(100) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_ProcessoContaGerencial)
);

CREATE TABLE ProducaoProduto (
    Cd_Caixa int NULL,
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProducaoProduto int NOT NULL,
    Dt_ProducaoProduto datetime NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProducaoProduto)
);

CREATE TABLE Produto (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_CEST varchar(7) NULL,
    Cd_ContaMargemContribuicao int NULL,
    Cd_GrupoNBM int NULL,
    Cd_GrupoProduto int NULL,
    Cd_GrupoTributacaoPIS int NULL,
    Cd_Natureza int NULL,
    Cd_Origem varchar(1) NULL,
    Cd_ProdutoANP int NULL,
    Cd_ProdutoSEF int NULL,
    Cd_Unidade varchar(2) NULL,
    Ds_CalculoValorTotal varchar(1) NULL,
    Ds_ClassificacaoFiscal varchar(15) NULL,
    Ds_SiglaProduto varchar(2) NULL,
    Fl_Complemento int NULL,
    Fl_VendBomba int NULL,
    Ic_Ativo int NULL,
    Ic_PermitidoVenderFracaoDeUnidade bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Produto varchar(120) NULL,
    No_CalculoValorTotal int NULL,
    No_ChecksumPAF int NULL,
    No_PresIcms varchar(1) NULL,
    No_SitTributaria varchar(3) NULL,
    No_Tipo int NULL,
    No_TipoProducao int NULL,
    No_TribIcms varchar(1) NULL,
    Qt_DiferencaInventarioEstoque float NULL,
    Qt_Emitir float NULL,
    Qt_Estoque float NULL,
    Qt_EstoqueMinimo decimal(18,4) NULL,
    Qt_SugestaoDeCompra float NULL,
    Qt_Venda decimal(18,4) NULL,
    Tx_BaseCalculo float NULL,
    Tx_Icms real NULL,
    Tx_IcmsStAnterior decimal(18,4) NULL,
    Tx_IcmsSub real NULL,
    Vl_BaseCalculoIcmsStAnterior decimal(18,4) NULL,
    Vl_CredIcmsMedio decimal(18,4) NULL,
    Vl_CredIcmsMedioInicial float NULL,
    Vl_CustoMedio decimal(18,4) NULL,
    Vl_PresIcms decimal(18,4) NULL,
    Ic_SemGTIN bit NULL,
    Im_Produto varbinary(max) NULL,
    Vl_UltimoCusto decimal(18,4) NULL,
    Qt_EstoqueInicial decimal(18,4) NULL,
    Vl_CustoMedioInicial decimal(18,4) NULL,
    Cd_GrupoProdutoTef int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Cd_CodBarras varchar(255) NULL,
    Cd_Operacao int NULL,
    Cd_TipoNF int NULL,
    Dt_Emissao datetime NULL,
    Ic_Excluido bit NULL,
    No_CupomFiscal bigint NULL,
    No_Impressora bigint NULL,
    No_Nota bigint NULL,
    No_StatusNFe int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ProdutoANP (
    Cd_ProdutoANP int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_ProdutoANP varchar(60) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ProdutoANP)
);

CREATE TABLE ProdutoEmInventarioDeEstoque (
    Cd_InventarioDeEstoque int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Diferenca decimal(18,4) NULL,
    Qt_EstoqueFisico decimal(18,4) NULL,
    Qt_EstoqueSistema decimal(18,4) NULL,
    Cd_Kardex int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_InventarioDeEstoque, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ProdutoFornecedor (
    Cd_Fornecedor int NOT NULL,
    Cd_Operacao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_ProdutoFornecedor varchar(50) NOT NULL,
    Ic_Sincronizado bit NULL,
    Tx_Conversao decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Fornecedor, Cd_PessoaUsuaria, Cd_ProdutoFornecedor)
);

CREATE TABLE ProdutoImportacaoVendaECF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_ProdutoVendaECF varchar(50) NOT NULL,
    Cd_TipoImportacaoVendaECF int NOT NULL,
    Ic_Sincronizado bit NULL,
    Tx_Conversao decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProdutoVendaECF, Cd_TipoImportacaoVendaECF)
);

CREATE TABLE ProdutoIntegracao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_ProdutoIntegracao int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ProdutoPermitidoCentroDeCustoCliente (
    Cd_CentroDeCustoCliente int NOT NULL,
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    Qt_Unidade decimal(18,4) NULL,
    PRIMARY KEY (Cd_CentroDeCustoCliente, Cd_Cliente, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ProdutoProgramaFidelidadeAdministradora (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NOT NULL,
    Ds_ModalidadeProduto varchar(50) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto, Cd_ProgramaFidelidadeAdministradora)
);

CREATE TABLE ProdutoTerminal (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoTerminal int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_ProdutoTerminal varchar(50) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProdutoTerminal)
);

CREATE TABLE ProdutoTransferencia (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoBaixa int NOT NULL,
    Cd_ProdutoEntrada int NOT NULL,
    Ic_Sincronizado bit NULL,
    Ic_TransferenciaAutomatica bit NULL,
    Qt_FatorMultiplicacao decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProdutoBaixa, Cd_ProdutoEntrada)
);

CREATE TABLE ProdutoTransportador (
    Cd_ProdutoTransportador int NOT NULL,
    Nm_ProdutoTransportador varchar(50) NULL,
    Ds_Ean13 varchar(13) NULL,
    Ds_NCM varchar(8) NULL,
    No_Tipo int NULL,
    PRIMARY KEY (Cd_ProdutoTransportador)
);

CREATE TABLE ProgramaFidelidadeAdministradora (
    Cd_AdministradoraFidelidade int NULL,
    Cd_ConPag int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NOT NULL,
    Cd_TipoRecebimento int NULL,
    Ds_ChaveLoja varchar(36) NULL,
    Ds_IP varchar(20) NULL,
    Ds_SenhaEmpresaUsuariaCripto varchar(50) NULL,
    Ds_Url varchar(300) NULL,
    Ic_Sincronizado bit NULL,
    Ic_UtilizaAcumulo bit NULL,
    Ic_UtilizaResgateComoRecebimento bit NULL,
    Nm_ProgramaFidelidadeAdministradora varchar(30) NULL,
    No_BDFezAtualizacao bigint NULL,
    No_Porta int NULL,
    No_ProtocoloAutorizacao int NULL,
    Tx_CustoAcumuloFidelidadeAdministradora decimal(18,4) NULL,
    Tx_CustoResgateFidelidadeAdministradora decimal(18,4) NULL,
    Qt_AcumuloPermitidoPorDia int NULL,
    Qt_AcumuloPermitidoPorMes int NULL,
    Qt_MaximaDeItemPermitido int NULL,
    No_Atualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora)
);

CREATE TABLE Promocao (
    Cd_Brinde int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_Promocao int NOT NULL,
    Ds_TextoCupomPromocao varchar(240) NULL,
    Ic_ImprimirUmaUnidadePorRelatorio bit NULL,
    Ic_PagarMultiplosBrindes bit NULL,
    Ic_Sincronizado bit NULL,
    No_TipoPromocao int NULL,
    Qt_Brinde decimal(18,4) NULL,
    Qt_DiasLimiteResgate decimal(18,4) NULL,
    Qt_Minima decimal(18,4) NULL,
    Qt_Produto decimal(18,4) NULL,
    Vl_ConversaoEmReais decimal(18,4) NULL,
    Vl_Total decimal(18,4) NULL,
    Tx_CashBack decimal(5,2) NULL,
    No_CheckSumPAF int NULL,
    Qt_Maxima decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Promocao)
);

CREATE TABLE Recebimento (
    Cd_AgenciaRec int NULL,
    Cd_BancoRec int NULL,
    Cd_Caixa int NULL,
    Cd_CgcCpf0 varchar(18) NULL,
    Cd_CgcCpf1 varchar(18) NULL,
    Cd_Cmc7Rec varchar(30) NULL,
    Cd_ContaAReceber int NULL,
    Cd_ContaRec varchar(20) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SequencialCartaFrete int NULL,
    Cd_Tipo0 int NULL,
    Cd_Tipo1 int NULL,
    Cd_TipoRecebimento int NULL,
    Dt_Lancamento datetime NULL,
    Dt_Recebimento datetime NULL,
    Ic_AjusteTipoRecebimento bit NULL,
    Ic_Depositado int NULL,
    Ic_Recebido bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_Suprimento int NULL,
    Nm_IdDocumentoRec varchar(20) NULL,
    No_LancamentoCaixaGeral int NULL,
    No_LanCcBancaria int NULL,
    No_Recebimento int NOT NULL,
    No_Sangria int NULL,
    Qt_DiasAtraso int NULL,
    Tp_DocDebito int NULL,
    Tp_Operacao int NULL,
    Tx_MoraRec decimal(18,4) NULL,
    Vl_Amortizacao decimal(18,4) NULL,
    Vl_JurosRec decimal(18,4) NULL,
    Vl_Recebimento decimal(18,4) NULL,
    Ds_Autorizacao varchar(20) NULL,
    Cd_CaixaOrigem int NULL,
    Vl_Tarifa decimal(18,4) NULL,
    No_Transacao bigint NULL,
    Ic_TransacaoTEF bit NULL,
    Cd_Abastecimento int NULL,
    Cd_Bico int NULL,
    Ic_Afericao bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Recebimento)
);

CREATE TABLE RecebimentoCupom (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Emissao datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CupomFiscal int NOT NULL,
    No_Impressora int NOT NULL,
    No_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Emissao, No_CupomFiscal, No_Impressora, No_Recebimento)
);

CREATE TABLE RecebimentoDeReceita (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Recebimento int NOT NULL,
    No_Receita int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Recebimento, No_Receita)
);

CREATE TABLE RecebimentoFiscal (
    Cd_AgenciaRec int NULL,
    Cd_BancoRec int NULL,
    Cd_CgcCpf0 varchar(18) NULL,
    Cd_CgcCpf1 varchar(18) NULL,
    Cd_Cmc7Rec varchar(30) NULL,
    Cd_ContaRec varchar(20) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Tipo0 int NULL,
    Cd_Tipo1 int NULL,
    Cd_TipoRecebimento int NULL,
    Dt_Lancamento datetime NULL,
    Dt_Recebimento datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_IdDocumentoRec varchar(20) NULL,
    No_BDFezAtualizacao int NULL,
    No_RecebimentoFiscal int NOT NULL,
    Tp_Operacao int NULL,
    Tx_MoraRec decimal(18,4) NULL,
    Vl_Amortizacao decimal(18,4) NULL,
    Vl_JurosRec decimal(18,4) NULL,
    Vl_Recebimento decimal(18,4) NULL,
    No_Atualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_RecebimentoFiscal)
);

CREATE TABLE RecebimentoFiscalNotaSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_Nota int NOT NULL,
    No_RecebimentoFiscal int NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_RecebimentoFiscal)
);

CREATE TABLE RecebimentoNotaSaida (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoNF int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Nota int NOT NULL,
    No_Recebimento int NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Recebimento)
);

CREATE TABLE RecebimentoPeloECF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoDocumentoECF int NULL,
    Cd_TipoRecebimentoECF int NULL,
    Dt_Emissao datetime NOT NULL,
    Dt_Movimento datetime NULL,
    No_ChecksumPAF int NULL,
    No_COO bigint NOT NULL,
    No_Impressora bigint NOT NULL,
    No_Recebimento int NULL,
    No_RecebimentoPeloECF bigint NOT NULL,
    Ic_Sincronizado bit NULL,
    Vl_Recebimento decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Emissao, No_COO, No_Impressora, No_RecebimentoPeloECF)
);

CREATE TABLE RecebimentoPorCaixa (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCaixaGeral int NOT NULL,
    No_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LancamentoCaixaGeral, No_Recebimento)
);

CREATE TABLE RecebimentoPorLanCcBancaria (
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LanCcBancaria int NOT NULL,
    No_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_LanCcBancaria, No_Recebimento)
);

CREATE TABLE RecebimentoPorLanCcPessoa (
    Cd_Pessoa int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lancamento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_LancamentoCcPessoa int NOT NULL,
    No_Recebimento int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Pessoa, Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoCcPessoa, No_Recebimento)
);

CREATE TABLE RecebivelCartao (
    Cd_AdministradoraCartao int NULL,
    Cd_BandeiraCartao int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_RecebivelCartao int NOT NULL,
    Dt_Vencimento date NULL,
    Dt_Venda date NULL,
    Ic_Atualizar bit NULL,
    Ic_Sincronizado bit NULL,
    No_TipoRecebivelCartao int NULL,
    Vl_Ajuste decimal(18,4) NULL,
    Vl_AReceber decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_JurosAntecipacao decimal(18,4) NULL,
    Vl_Recebido decimal(18,4) NULL,
    Vl_Saldo decimal(18,4) NULL,
    Id_ResumoEletronicoCartaoEDI bigint NULL,
    Cd_VendaCartao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_RecebivelCartao)
);

CREATE TABLE Receita (
    Cd_Cliente int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Receita int NULL,
    Cd_SeqReceita int NULL,
    Ds_Receita varchar(60) NULL,
    Dt_Inclusao datetime NULL,
    Dt_Lancamento datetime NULL,
    Ic_LancamentoFeitoPeloSistema bit NULL,
    Ic_Sincronizado bit NULL,
    No_Nota int NULL,
    No_Receita int NOT NULL,
    No_TipoLiquidacao int NULL,
    Vl_Total decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Receita)
);

CREATE TABLE ReducaoZ (
    Al_T01 decimal(18,4) NULL,
    Al_T02 decimal(18,4) NULL,
    Al_T03 decimal(18,4) NULL,
    Al_T04 decimal(18,4) NULL,
    Al_T05 decimal(18,4) NULL,
    Al_T06 decimal(18,4) NULL,
    Al_T07 decimal(18,4) NULL,
    Al_T08 decimal(18,4) NULL,
    Al_T09 decimal(18,4) NULL,
    Al_T10 decimal(18,4) NULL,
    Al_T11 decimal(18,4) NULL,
    Al_T12 decimal(18,4) NULL,
    Al_T13 decimal(18,4) NULL,
    Al_T14 decimal(18,4) NULL,
    Al_T15 decimal(18,4) NULL,
    Al_T16 decimal(18,4) NULL,
    Al_T17 decimal(18,4) NULL,
    Al_T18 decimal(18,4) NULL,
    Al_T19 decimal(18,4) NULL,
    Al_T20 decimal(18,4) NULL,
    Cd_IEstadualEmpresaUsuariaECF varchar(20) NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ds_ContadorEspecificoOperacoesNaoFiscais varchar(120) NULL,
    Ds_ContadorEspecificoRelatoriosGerenciais varchar(120) NULL,
    Ds_LetraIndicativaMemoriaAdicional varchar(5) NULL,
    Ds_MarcaECF varchar(15) NULL,
    Ds_ModeloECF varchar(20) NULL,
    Ds_TipoECF varchar(7) NULL,
    Ds_TotalizadoresParciaisNaoSujeitosAoICMS varchar(392) NULL,
    Ds_VersaoSoftwareBasicoECF varchar(20) NULL,
    Dt_EmissaoReducaoZ datetime NULL,
    Dt_InstalacaoSoftwareECF datetime NULL,
    Dt_Movimento datetime NOT NULL,
    Ic_PermiteDescontoISS bit NULL,
    Ic_Sincronizado bit NULL,
    No_Checksum int NULL,
    No_CnpjEmpresaUsuariaECF varchar(20) NULL,
    No_ContadorComprovantesDebitoOuCredito int NULL,
    No_ContadorComprovantesDebitoOuCreditoCancelados int NULL,
    No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos int NULL,
    No_ContadorCupomFiscal int NULL,
    No_ContadorCupomFiscalCancelado int NULL,
    No_ContadorFitaDetalheEmitida int NULL,
    No_ContadorGeralOperacoesNaoFiscais int NULL,
    No_ContadorGeralRelatorioGerencial int NULL,
    No_ContadorOperacaoNaoFiscalCancelada int NULL,
    No_ContadorReducaoZ int NULL,
    No_ContadorReinicioDeOperacao int NULL,
    No_Impressora bigint NOT NULL,
    No_ModoEmissaoReducaoZ int NULL,
    No_OrdemUsuario int NULL,
    No_Serie varchar(100) NULL,
    Qt_ContOperacoes int NULL,
    Qt_ContReducoes int NULL,
    Tp_T01 int NULL,
    Tp_T02 int NULL,
    Tp_T03 int NULL,
    Tp_T04 int NULL,
    Tp_T05 int NULL,
    Tp_T06 int NULL,
    Tp_T07 int NULL,
    Tp_T08 int NULL,
    Tp_T09 int NULL,
    Tp_T10 int NULL,
    Tp_T11 int NULL,
    Tp_T12 int NULL,
    Tp_T13 int NULL,
    Tp_T14 int NULL,
    Tp_T15 int NULL,
    Tp_T16 int NULL,
    Tp_T17 int NULL,
    Tp_T18 int NULL,
    Tp_T19 int NULL,
    Tp_T20 int NULL,
    Vl_AcrescimosICMS decimal(18,4) NULL,
    Vl_AcrescimosISS decimal(18,4) NULL,
    Vl_CancelamentosICMS decimal(18,4) NULL,
    Vl_CancelamentosISS decimal(18,4) NULL,
    Vl_DescontosICMS decimal(18,4) NULL,
    Vl_DescontosISS decimal(18,4) NULL,
    Vl_GTotalFinal decimal(18,4) NULL,
    Vl_IsentasICMS decimal(18,4) NULL,
    Vl_IsentasISS decimal(18,4) NULL,
    Vl_NaoIncidenciaICMS decimal(18,4) NULL,
    Vl_NaoIncidenciaISS decimal(18,4) NULL,
    Vl_SubTribICMS decimal(18,4) NULL,
    Vl_SubTribISS decimal(18,4) NULL,
    Vl_T01 decimal(18,4) NULL,
    Vl_T02 decimal(18,4) NULL,
    Vl_T03 decimal(18,4) NULL,
    Vl_T04 decimal(18,4) NULL,
    Vl_T05 decimal(18,4) NULL,
    Vl_T06 decimal(18,4) NULL,
    Vl_T07 decimal(18,4) NULL,
    Vl_T08 decimal(18,4) NULL,
    Vl_T09 decimal(18,4) NULL,
    Vl_T10 decimal(18,4) NULL,
    Vl_T11 decimal(18,4) NULL,
    Vl_T12 decimal(18,4) NULL,
    Vl_T13 decimal(18,4) NULL,
    Vl_T14 decimal(18,4) NULL,
    Vl_T15 decimal(18,4) NULL,
    Vl_T16 decimal(18,4) NULL,
    Vl_T17 decimal(18,4) NULL,
    Vl_T18 decimal(18,4) NULL,
    Vl_T19 decimal(18,4) NULL,
    Vl_T20 decimal(18,4) NULL,
    Vl_TotalizadorAcrescimosNaoFiscais decimal(18,4) NULL,
    Vl_TotalizadorCancelamentosNaoFiscais decimal(18,4) NULL,
    Vl_TotalizadorDescontosNaoFiscais decimal(18,4) NULL,
    Vl_TotalizadorSangria decimal(18,4) NULL,
    Vl_TotalizadorSuprimento decimal(18,4) NULL,
    No_ChecksumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Movimento, No_Impressora)
);

CREATE TABLE RegistroDeEntradaICMS (
    Cd_PessoaUsuaria int NOT NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Cd_TipoNF int NOT NULL,
    No_DocumentoFiscal int NOT NULL,
    Cd_Pessoa int NOT NULL,
    Cd_Cfop int NOT NULL,
    Tx_Icms decimal(18,4) NOT NULL,
    Dt_Escrituracao datetime NULL,
    Vl_Contabil decimal(18,4) NULL,
    Vl_BaseCalculoICMS decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_IsentasOuNaoTributada decimal(18,4) NULL,
    Vl_Outras decimal(18,4) NULL,
    Vl_BasCalIcmsNF decimal(18,4) NULL,
    Vl_IcmsNF decimal(18,4) NULL,
    Vl_BasCalIcmsSTNF decimal(18,4) NULL,
    Vl_IcmsSTNF decimal(18,4) NULL,
    Ds_ObservacaoUsuario varchar(200) NULL,
    No_Entrada int NULL,
    No_Atualizacao int NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Cd_Cfop, Cd_Pessoa, Cd_PessoaUsuaria, Cd_TipoNF, No_Ano, No_DocumentoFiscal, No_Mes, Tx_Icms)
);

CREATE TABLE RegistroDeSaidaICMS (
    Cd_PessoaUsuaria int NOT NULL,
    No_Ano int NOT NULL,
    No_Mes int NOT NULL,
    Cd_TipoNF int NOT NULL,
    No_DocumentoFiscalInicial int NOT NULL,
    Cd_Cfop int NOT NULL,
    Tx_Icms decimal(18,4) NOT NULL,
    Dt_Escrituracao datetime NOT NULL,
    No_DocumentoFiscalFinal int NULL,
    Cd_UFDestino int NULL,
    Vl_Contabil decimal(18,4) NULL,
    Vl_BaseCalculoICMS decimal(18,4) NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_IsentasOuNaoTributada decimal(18,4) NULL,
    Vl_Outras decimal(18,4) NULL,
    Ds_ObservacaoUsuario varchar(200) NULL,
    Ds_ObservacaoSistema varchar(max) NULL,
    Ic_Cancelada bit NULL,
    No_Impressora bigint NULL,
    Dt_Movimento datetime NULL,
    Qt_ContReducoes bigint NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Cd_Cfop, Cd_PessoaUsuaria, Cd_TipoNF, Dt_Escrituracao, No_Ano, No_DocumentoFiscalInicial, No_Mes, Tx_Icms)
);

CREATE TABLE RegistroE2 (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ds_Unidade varchar(6) NULL,
    Nm_Produto varchar(40) NULL,
    No_ChecksumPAF int NULL,
    Qt_Estoque decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    Vl_CustoMedio decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE RegistroE3 (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_MarcaECF varchar(20) NULL,
    Ds_MFAdicional varchar(1) NULL,
    Ds_ModeloECF varchar(20) NULL,
    Ds_TipoECF varchar(7) NULL,
    Dt_AtualizacaoEstoque datetime NULL,
    No_ChecksumPAF int NULL,
    Ic_Sincronizado bit NULL,
    No_Serie varchar(20) NOT NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Serie)
);

CREATE TABLE RegistroExcluido (
    Ds_Cd varchar(50) NULL,
    Dt_ExclusaoRegistro datetime NULL,
    Nm_Tabela varchar(100) NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE RegistroLoteArquivoCNAB240 (
    Cd_Agencia int NULL,
    Cd_ArquivoCNAB240 int NOT NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_LoteArquivoCNAB240 int NOT NULL,
    Cd_Pessoa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Pagamento datetime NULL,
    Dv_Agencia varchar(1) NULL,
    Dv_AgenciaConta varchar(1) NULL,
    Dv_Conta varchar(1) NULL,
    Ic_Sincronizado bit NULL,
    No_BDFezAtualizacao int NULL,
    No_CamaraCentralizadora int NULL,
    No_Finalidade int NULL,
    No_ModoAviso int NULL,
    No_RegistroLoteArquivoCNAB240 int NOT NULL,
    Vl_Pagamento decimal(18,4) NULL,
    PRIMARY KEY (Cd_ArquivoCNAB240, Cd_LoteArquivoCNAB240, Cd_PessoaUsuaria, No_RegistroLoteArquivoCNAB240)
);

CREATE TABLE RegraProgramaFidelidade (
    Cd_Cliente int NULL,
    Cd_ClienteFidelidade int NULL,
    Cd_GrupoCliente int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_RegraProgramaFidelidade int NOT NULL,
    Cd_TipoVenda int NULL,
    Ic_Ativo int NULL,
    Ic_Sincronizado bit NULL,
    No_PublicoAlvo int NULL,
    Qt_CasaDecimaisParaPontosFidelidade int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_RegraProgramaFidelidade)
);

CREATE TABLE RegraProgramaFidelidadeProduto (
    Cd_GrupoProduto int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_RegraProgramaFidelidade int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Escopo int NULL,
    No_Regra int NOT NULL,
    No_TipoReferenciaPontuacao int NULL,
    Qt_Pontos decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_RegraProgramaFidelidade, No_Regra)
);

-- Relatorio's first 16 columns in the order 1603's INSERT INTO Relatorio SELECT (no column list) fills them.
CREATE TABLE Relatorio (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Relatorio int NOT NULL,
    Cd_FiltroRelatorio int NULL,
    Nm_ArquivoRelatorio varchar(200) NULL,
    Ds_Agrupamento varchar(200) NULL,
    Ds_Aplicacao varchar(200) NULL,
    Ic_Ativo bit NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_ExecutarAntesChamadaRelatorio int NULL,
    Ic_AlertarSobreFechamentoDiarioAtrasado bit NULL,
    Ic_ExigirSincronizacao bit NULL,
    Ds_CamposFiltrosDesabilitar varchar(200) NULL,
    Ds_CamposFiltrosObrigatorio varchar(200) NULL,
    Ds_CampoFiltroNaoAtribuirParametro varchar(200) NULL,
    Ds_Relatorio varchar(200) NULL,
    Ds_LocalRelatorio varchar(200) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Relatorio)
);

CREATE TABLE RelatorioFavorito (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Relatorio int NOT NULL,
    Cd_Usuario int NOT NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Relatorio, Cd_Usuario)
);

CREATE TABLE RelFinanceiro1 (
    Ds_Observacao varchar(200) NULL,
    Ic_Sincronizado bit NULL,
    Nm_Descricao varchar(200) NULL,
    Nm_Grupo varchar(200) NULL,
    Vl_Soma1 decimal(18,4) NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE ResgateDeCheque (
    Cd_Cliente int NULL,
    Cd_ContaAReceber int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ResgateDeCheque int NOT NULL,
    Dt_ResgateCheque datetime NULL,
    Ic_Sincronizado bit NULL,
    No_Recebimento int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ResgateDeCheque)
);

CREATE TABLE ResgateFidelidadeAdministradora (
    Cd_ContaAReceber int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProgramaFidelidadeAdministradora int NULL,
    Cd_ResgateFidelidadeAdministradora int NOT NULL,
    Ds_CPFCliente varchar(11) NULL,
    Ds_IdentificacaoRecebimento varchar(200) NULL,
    Ds_IdentificacaoVenda varchar(200) NULL,
    Ds_MensagemRetorno varchar(100) NULL,
    Ds_NSU varchar(40) NULL,
    Ds_StringEnviada varchar(200) NULL,
    Ds_StringRecebida varchar(200) NULL,
    Dt_Fechamento datetime NULL,
    Dt_ResgateFidelidadeAdministradora datetime NULL,
    Dt_Vencimento datetime NULL,
    Ic_Fechada bit NULL,
    Ic_Sincronizado bit NULL,
    No_Andamento int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_Recebimento int NULL,
    Vl_Compra decimal(18,4) NULL,
    Vl_Custo decimal(18,4) NULL,
    Vl_PagoPeloCliente decimal(18,4) NULL,
    Vl_ResgateFidelidadeAdministradora decimal(18,4) NULL,
    Cd_TipoNF tinyint NULL,
    No_Nota int NULL,
    Nm_Usuario varchar(20) NULL,
    No_Atualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ResgateFidelidadeAdministradora)
);

CREATE TABLE ResgateProgramaFidelidade (
    Cd_BrindeFidelidade int NULL,
    Hr_ResgateProgramaFidelidade datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ResgateProgramaFidelidade int NOT NULL,
    Qt_BrindeFidelidade decimal(18,4) NULL,
    PRIMARY KEY (No_ResgateProgramaFidelidade)
);

CREATE TABLE RespBico (
    Cd_Bico int NOT NULL,
    Cd_Caixa int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_RespBico datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    No_EncerranteEletronicoAbertura float NULL,
    No_EncerranteEletronicoFechamento float NULL,
    No_EncerranteMecanicoAbertura float NULL,
    No_EncerranteMecanicoFechamento float NULL,
    Qt_Venda float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Bico, Cd_Caixa, Cd_PessoaUsuaria, Dt_RespBico)
);

CREATE TABLE RestricaoDeVenda (
    Cd_Cliente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_PermitirVenda int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cliente, Cd_PessoaUsuaria, Cd_Produto)
);

CREATE TABLE ResumoDeVendaEDI (
    DtCredito varchar(18) NULL,
    DtResumoVenda datetime NULL,
    IdAdministradoraCartao int NULL,
    IdArquivoEDI int NULL,
    IdBandeira int NULL,
    IdResumoDeVenda bigint NULL,
    NoAgencia int NULL,
    NoBanco int NULL,
    NoConta bigint NULL,
    NoEstabelecimento int NULL,
    NoResumoDeVenda int NULL,
    NoTipoResumoVenda int NULL,
    QtComprovanteVendaAceito int NULL,
    QtComprovanteVendaRejeitado int NULL,
    VlBruto decimal(18,4) NULL,
    VlDesconto decimal(18,4) NULL,
    VlGorjeta decimal(18,4) NULL,
    VlLiquido decimal(18,4) NULL,
    VlRejeitado decimal(18,4) NULL,
    VlTaxaServico decimal(18,4) NULL,
    DsTipoNaAdministradoraEDI varchar(40) NULL,
    DtCapturaTransacao datetime NULL,
    TxComissao decimal(18,4) NULL,
    TxGarantia decimal(18,4) NULL,
    IcDuplicado bit NULL,
    NoParcela int NULL,
    QtParcela int NULL,
    DsIdentificadorUnico varchar(50) NULL,
    IcVendaGeradaPeloRecebimento bit NULL,
    VlTarifa decimal(18,4) NULL
);

CREATE TABLE ResumoEletronicoCartaoEDI (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_TipoResumoVenda varchar(50) NULL,
    Dt_CapturaTransacao date NULL,
    Dt_Credito date NULL,
    Dt_EmissaoArquivo date NULL,
    Dt_ResumoVenda date NULL,
    Id_ArquivoEDI int NULL,
    Id_ResumoEletronicoCartaoEDI bigint NOT NULL,
    Cd_AdministradoraCartaoEDI int NULL,
    Cd_BandeiraCartaoEDI int NULL,
    No_Agencia int NULL,
    No_Banco int NULL,
    No_Conta bigint NULL,
    No_Estabelecimento int NULL,
    No_LanCcBancaria int NULL,
    No_ResumoDeVenda bigint NULL,
    No_SequenciaArquivo int NULL,
    No_TipoResumoVenda int NULL,
    Qt_ComprovanteVendaAceito int NULL,
    Qt_ComprovanteVendaRejeitado int NULL,
    Tx_Comissao decimal(18,4) NULL,
    Tx_Garantia decimal(18,4) NULL,
    Vl_Bruto decimal(18,4) NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_Liquido decimal(18,4) NULL,
    Vl_Rejeitado decimal(18,4) NULL,
    Ic_Sincronizado bit NULL,
    Ic_Duplicado bit NULL,
    Cd_BaixaRecebivelCartao int NULL,
    Cd_RecebivelCartao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Id_ResumoEletronicoCartaoEDI)
);

CREATE TABLE SaldoDiarioContaGerencial (
    Cd_ContaGerencial int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Lancamento datetime NOT NULL,
    Ic_Sincronizado bit NULL,
    Vl_Credito decimal(18,4) NULL,
    Vl_Debito decimal(18,4) NULL,
    Vl_SaldoFinal decimal(18,4) NULL,
    Vl_SaldoInicial decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_ContaGerencial, Cd_PessoaUsuaria, Dt_Lancamento)
);

CREATE TABLE Sangria (
    Cd_Caixa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Sangria int NOT NULL,
    Cd_TipoRecebimento int NULL,
    Cd_TipoSangria int NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_AcertoAbastecimento int NULL,
    No_BDFezAtualizacao int NULL,
    No_ColetaDeSangria int NULL,
    No_Coo int NULL,
    No_Identificacao int NULL,
    No_Impressora int NULL,
    No_LancamentoCaixaGeral int NULL,
    Vl_ConferenciaDeSangria decimal(18,4) NULL,
    Vl_Sangria decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    No_Atualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Sangria)
);

CREATE TABLE SangriaNaoRegistrada (
    Cd_Caixa int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoRecebimento int NULL,
    Cd_TipoSangria int NULL,
    Dt_Emissao datetime NULL,
    Ic_Sincronizado bit NULL,
    No_ColetaDeSangria int NULL,
    No_Identificacao int NULL,
    No_LancamentoCaixaGeral int NULL,
    No_SangriaNaoRegistrada int NOT NULL,
    Vl_Sangria decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_SangriaNaoRegistrada)
);

CREATE TABLE SaqueConBan (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoLanCCBancaria int NULL,
    Ds_Historico varchar(50) NULL,
    Dt_Saque datetime NULL,
    Ic_Sincronizado bit NULL,
    Id_Lancamento varchar(10) NULL,
    No_LancamentoCaixaGeral int NULL,
    No_LanCcBancaria int NULL,
    No_SaqueConBan int NOT NULL,
    Vl_Saque decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_SaqueConBan)
);

CREATE TABLE SequenciadorGeral (
    Nm_Atributo varchar(50) NOT NULL,
    No_Sequencial int NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    PRIMARY KEY (Nm_Atributo)
);

CREATE TABLE SerieNF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Serie int NOT NULL,
    Ic_ObrigatorioDigPessoa bit NULL,
    Ic_PermitirCompra bit NULL,
    Ic_PermitirDevolucoes bit NULL,
    Ic_PermitirOutrasSaidas bit NULL,
    Ic_PermitirVenda bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_Utilizado bit NULL,
    Nm_Serie varchar(2) NULL,
    Tp_Emissao int NULL,
    Tp_Numeracao int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Serie)
);

CREATE TABLE ServicoCTe (
    Cd_PessoaEmitente int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ServicoTransporte int NOT NULL,
    Cd_TipoCTe int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CTe int NOT NULL,
    Vl_Servico decimal(18,4) NULL,
    PRIMARY KEY (Cd_PessoaEmitente, Cd_PessoaUsuaria, Cd_ServicoTransporte, Cd_TipoCTe, No_CTe)
);

CREATE TABLE ServicoTransporte (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ServicoTransporte int NOT NULL,
    Ds_ServicoTransporte varchar(100) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_ServicoTransporte)
);

CREATE TABLE ServicoWeb (
    IdServicoWeb int NOT NULL,
    DsUrlServicoWeb varchar(300) NULL,
    IdCliente int NULL,
    NmServicoWeb varchar(100) NULL,
    PRIMARY KEY (IdServicoWeb)
);

CREATE TABLE Sincronizacao (
    Ds_Chave varchar(200) NULL,
    Ds_Evento varchar(1) NULL,
    Hr_Sincronizacao datetime NULL,
    Id_Sincronizacao int NOT NULL,
    Nm_Tabela varchar(100) NULL,
    Nm_UsuarioDB varchar(50) NULL,
    No_BinaryChecksum int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Id_Sincronizacao)
);

CREATE TABLE SincronizacaoAdministradoraFidelidade (
    Id_SincronizacaoAdministradoraFidelidade int NOT NULL,
    Nm_Tabela varchar(100) NULL,
    Hr_Sincronizacao datetime NULL,
    Ds_Chave varchar(50) NULL,
    PRIMARY KEY (Id_SincronizacaoAdministradoraFidelidade)
);

CREATE TABLE SistemaTerceiro (
    DsChaveSistemaTerceiro varchar(32) NULL,
    DsSenhaCripto varchar(100) NULL,
    IdSistemaTerceiro int NOT NULL,
    NmSistemaTerceiro varchar(30) NULL,
    PRIMARY KEY (IdSistemaTerceiro)
);

CREATE TABLE SisTubulacao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NOT NULL,
    Ic_Ativo bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_SisTubulacao varchar(10) NULL,
    Qt_Diferenca float NULL,
    Qt_Estoque decimal(18,4) NULL,
    Qt_EstoqueInicial float NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SisTubulacao)
);

CREATE TABLE SiTef (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Status varchar(3) NULL,
    Ds_TipoOperacao varchar(3) NOT NULL,
    Dt_PreDatado datetime NULL,
    Dt_Transacao datetime NULL,
    Hr_TransacaoHost datetime NULL,
    Hr_TransacaoLocal datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_Rede varchar(8) NULL,
    No_Autorizacao int NULL,
    No_BDFezAtualizacao int NULL,
    No_Identificacao int NOT NULL,
    No_Lote int NULL,
    No_Recebimento int NULL,
    No_TipoParcelamento int NULL,
    No_TipoTransacao int NULL,
    No_Transacao varchar(12) NULL,
    Qt_Parcelas int NULL,
    No_Atualizacao int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_TipoOperacao, No_Identificacao)
);

CREATE TABLE SubGrupoContaDRE (
    Cd_GrupoContaDRE int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SubGrupoContaDRE int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_SubGrupoContaDRE varchar(40) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_SubGrupoContaDRE)
);

CREATE TABLE Tanque (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Ic_Ativo int NULL,
    Ic_Sincronizado bit NULL,
    No_ChecksumPAF int NULL,
    No_Tanque int NOT NULL,
    Qt_Capacidade decimal(18,4) NULL,
    Qt_Estoque float NULL,
    Tp_MedidaTanque int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_Tanque)
);

CREATE TABLE TanqueDesativado (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Desativacao datetime NOT NULL,
    No_Tanque int NOT NULL,
    Cd_Produto int NULL,
    Cd_SisTubulacao int NULL,
    Ic_Sincronizado bit NULL,
    Qt_Capacidade decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Dt_Desativacao, No_Tanque)
);

CREATE TABLE Tarefa (
    IdTarefa int NOT NULL,
    DsTarefa varchar(8000) NULL,
    DsTituloTarefa varchar(150) NULL,
    PRIMARY KEY (IdTarefa)
);

CREATE TABLE TarefaBD (
    IdTarefaBD int NOT NULL,
    DsTarefaBD varchar(255) NULL,
    DsTituloTarefaBD varchar(255) NULL,
    DtConclusao datetime NULL,
    IcConcluido bit NULL,
    IdBD int NULL,
    NoTipoTarefa int NULL,
    PRIMARY KEY (IdTarefaBD)
);

CREATE TABLE TarefaIdentificacaoRFIDAutomacao (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_AutomacaoBomba int NOT NULL,
    No_TarefaIdentificacaoRFIDAutomacao bigint NOT NULL,
    Ds_IdentificadorCartao varchar(16) NULL,
    No_Tarefa int NULL,
    Ic_Concluido bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_AutomacaoBomba, No_TarefaIdentificacaoRFIDAutomacao)
);

CREATE TABLE TecBan (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Status varchar(3) NULL,
    Ds_TipoOperacao varchar(3) NOT NULL,
    Dt_PreDatado datetime NULL,
    Dt_Transacao datetime NULL,
    Hr_TransacaoHost datetime NULL,
    Hr_TransacaoLocal datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_Rede varchar(8) NULL,
    No_Autorizacao int NULL,
    No_Identificacao int NOT NULL,
    No_Lote int NULL,
    No_Recebimento int NULL,
    No_TipoParcelamento int NULL,
    No_TipoTransacao int NULL,
    No_Transacao varchar(12) NULL,
    Qt_Parcelas int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_TipoOperacao, No_Identificacao)
);

CREATE TABLE TEF (
    Cd_PessoaUsuaria int NOT NULL,
    Ds_Status varchar(3) NULL,
    Ds_TipoOperacao varchar(3) NOT NULL,
    Dt_PreDatado datetime NULL,
    Dt_Transacao datetime NULL,
    Hr_TransacaoHost datetime NULL,
    Hr_TransacaoLocal datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_Rede varchar(8) NULL,
    No_Autorizacao int NULL,
    No_Identificacao int NOT NULL,
    No_Lote int NULL,
    No_Recebimento int NULL,
    No_TipoParcelamento int NULL,
    No_TipoTransacao int NULL,
    No_Transacao varchar(12) NULL,
    Qt_Parcelas int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Ds_TipoOperacao, No_Identificacao)
);

CREATE TABLE TEFHouse (
    Nm_TefHouse varchar(30) NULL,
    Cd_TefHouse int NULL,
    DsTefHouse varchar(30) NULL,
    IdTefHouse int NULL
);

CREATE TABLE TempRelCaixa14 (
    Label1 varchar(100) NULL,
    Label2 varchar(100) NULL,
    Label3 varchar(100) NULL,
    Label4 varchar(100) NULL,
    Cd_Grupo varchar(20) NULL,
    Nm_Grupo varchar(150) NULL,
    Cd_Item int NULL,
    Nm_Item varchar(150) NULL,
    Valor1 decimal(18,4) NULL,
    Valor2 decimal(18,4) NULL,
    Valor3 decimal(18,4) NULL
);

CREATE TABLE TerminalDescarga (
    Cd_AdministradoraTerminal int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_ProdutoTerminal int NULL,
    Cd_TerminalDescarga int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Terminal varchar(50) NULL,
    No_ProximaChamadaFila int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TerminalDescarga)
);

CREATE TABLE TerminalTEF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TerminalTEF int NOT NULL,
    Ds_IdentificadorTerminalTEF varchar(20) NULL,
    Ds_MACTerminalTEF varchar(20) NULL,
    Ds_ModeloTerminal varchar(20) NULL,
    Ds_SerialTerminalTEF varchar(40) NULL,
    Ds_OTP varchar(50) NULL,
    No_TipoApiTEF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TerminalTEF)
);

CREATE TABLE TermoLMC (
    Cd_CgcCpf varchar(18) NULL,
    Cd_IEstRg varchar(25) NULL,
    Ds_DataExtenso varchar(60) NULL,
    Ds_Endereco varchar(100) NULL,
    Ds_Termo varchar(40) NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_Cidade varchar(50) NULL,
    Nm_Combustivel varchar(60) NULL,
    Nm_Distribuidora varchar(60) NULL,
    Nm_Pessoa varchar(60) NULL,
    Nm_UF varchar(25) NULL,
    No_Livro int NULL,
    No_PaginaFinal int NULL,
    No_PaginaInicial int NULL,
    Qt_CapacidadeTanque decimal(18,4) NULL,
    Qt_Paginas int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Ds_Termo)
);

CREATE TABLE TipoAjusteEDI (
    DsTipoAjusteEDI varchar(100) NULL,
    IdAdministradoraCartao int NOT NULL,
    IdTipoAjusteEDI int NOT NULL,
    PRIMARY KEY (IdAdministradoraCartao, IdTipoAjusteEDI)
);

CREATE TABLE TipoApuracaoPisCofins (
    No_OpcaoTributacaoReceitaFederal int NOT NULL,
    Ds_TipoApuracaoPisCofins varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (No_OpcaoTributacaoReceitaFederal)
);

CREATE TABLE TipoCaixa (
    Cd_TipoCaixa int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoCaixa varchar(21) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoCaixa)
);

CREATE TABLE TipoCapturaEDI (
    DsTipoCaptura varchar(20) NULL,
    IdTipoCaptura int NULL
);

CREATE TABLE TipoCartaFrete (
    Cd_TipoCartaFrete int NOT NULL,
    Ic_DigitarAdiantamento bit NULL,
    Ic_DigitarCustoMercadoria bit NULL,
    Ic_DigitarDescontoQuebra bit NULL,
    Ic_DigitarDescontos bit NULL,
    Ic_DigitarPeso bit NULL,
    Ic_DigitarValorMercadoria bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoCartaFrete varchar(40) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoCartaFrete)
);

CREATE TABLE TipoCartao (
    Cd_TipoCartao int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoCartao varchar(20) NULL,
    No_PessoaImpressaNoCupom int NULL,
    Qt_PendenciasPermitidas int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoCartao)
);

CREATE TABLE TipoCartaoCliente (
    Cd_Cliente int NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_TipoCartao int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Estabelecimento int NULL,
    No_ProcedimentoAutorizacao int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoCartao)
);

CREATE TABLE TipoContaAPagar (
    Cd_TipoContaAPagar int NOT NULL,
    Ds_ContaAPagar varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoContaAPagar)
);

CREATE TABLE TipoContaAReceber (
    Cd_TipoContaAReceber int NOT NULL,
    Cd_GrupoContaAReceber int NULL,
    Fl_Bloquear bit NULL,
    Fl_Cobrar bit NULL,
    Fl_DigAgencia bit NULL,
    Fl_DigBanco bit NULL,
    Fl_DigCmc7 bit NULL,
    Fl_DigConta bit NULL,
    Fl_DigNumero bit NULL,
    Fl_Negativar bit NULL,
    Fl_Reapresentar bit NULL,
    Ic_GeraDebitoContaBanco bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_ContaReceber varchar(20) NULL,
    Nm_Descricao varchar(100) NULL,
    Nm_Mensagem varchar(255) NULL,
    Nm_MotivoReapresentar varchar(100) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoContaAReceber)
);

CREATE TABLE TipoCorrecaoNotaSaida (
    Cd_TipoCorrecaoNotaSaida int NOT NULL,
    Ds_TipoCorrecaoNotaSaida varchar(60) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_TipoCorrecaoNotaSaida)
);

CREATE TABLE TipoCTe (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCTe int NOT NULL,
    Ds_TipoCte varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    No_Modelo int NULL,
    No_Serie int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoCTe)
);

CREATE TABLE TipoCtrc (
    Cd_Modelo int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SubSerie int NULL,
    Cd_TipoCtrc int NOT NULL,
    Ds_Serie varchar(1) NULL,
    Ds_TipoCtrc varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoCtrc)
);

CREATE TABLE TipoDespesa (
    Cd_Despesa int NOT NULL,
    Fl_DigFornecedor bit NULL,
    Fl_DigNotaFiscal bit NULL,
    Fl_HabContaPagar bit NULL,
    Fl_HabLanBan bit NULL,
    Fl_HabLanCCFuncionario bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Despesa varchar(35) NULL,
    Te_HistoricoComplementar varchar(30) NULL,
    Tx_Provisao13 decimal(18,4) NULL,
    Tx_ProvisaoFerias decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Despesa)
);

CREATE TABLE TipoDivergenciaCaixa (
    Cd_TipoDivergenciaCaixa int NOT NULL,
    Ds_DivergenciaCaixa varchar(40) NULL,
    Ic_Sincronizado bit NULL,
    No_NaturezaDivergencia int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoDivergenciaCaixa)
);

CREATE TABLE TipoDocumentoDespesa (
    Cd_TipoDocumentoDespesa int NOT NULL,
    Nm_TipoDocumentoDespesa varchar(30) NULL,
    Ic_UtilizadoEmFolha bit NULL,
    PRIMARY KEY (Cd_TipoDocumentoDespesa)
);

CREATE TABLE TipoDocumentoECF (
    Cd_TipoDocumentoECF int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoDocumentoECF varchar(25) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoDocumentoECF)
);

CREATE TABLE TipoImportacaoVendaECF (
    Cd_TipoImportacaoVendaECF int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_ImportacaoVendaECF varchar(40) NULL,
    PRIMARY KEY (Cd_TipoImportacaoVendaECF)
);

CREATE TABLE TipoImposto (
    Cd_TipoImposto int NOT NULL,
    Ds_TipoImposto varchar(20) NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoImposto)
);

CREATE TABLE TipoIntegracao (
    Cd_TipoIntegracao int NOT NULL,
    Ds_TipoIntegracao varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_TipoIntegracao)
);

CREATE TABLE TipoKardex (
    Cd_TipoKardex int NOT NULL,
    Ds_TipoKardex varchar(30) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_TipoKardex)
);

CREATE TABLE TipoLancamentoFluxoCaixa (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoLancamentoFluxoCaixa int NOT NULL,
    Ds_TipoLancamentoFluxoCaixa varchar(50) NULL,
    Ic_Sincronizado bit NULL,
    Cd_ContaGerencial int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoLancamentoFluxoCaixa)
);

CREATE TABLE TipoLanCCBancaria (
    Cd_ContaDespesa int NULL,
    Cd_TipoLanCCBancaria int NOT NULL,
    Fl_DigitarNumero bit NULL,
    Fl_PermitirDuplicidadeNumero bit NULL,
    Fl_PermitirFavorecido bit NULL,
    Fl_PermitirNaoDigDt_LanConta bit NULL,
    Fl_PermitirValorNegativo bit NULL,
    Fl_PermitirValorPositivo bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoLanCCBancaria varchar(15) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoLanCCBancaria)
);

CREATE TABLE TipoLogradouro (
    Cd_TipoLogradouro int NOT NULL,
    Ds_AbreviadoTipoLogradouro varchar(5) NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoLogradouro varchar(20) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TipoLogradouro)
);

CREATE TABLE TipoMovimentoKardex (
    Cd_TipoMovimentoKardex int NOT NULL,
    Ds_TipoMovimentoKardex varchar(40) NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_TipoMovimentoKardex)
);

CREATE TABLE TipoNF (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_SubSerie int NULL,
    Cd_TipoNF int NOT NULL,
    Ds_ModeloNF varchar(2) NULL,
    Ds_Serie varchar(3) NULL,
    Ds_TipoNF varchar(30) NULL,
    Ic_DisponivelNaEntrada int NULL,
    Ic_DisponivelNaSaida int NULL,
    Ic_ObrigatorioDigPessoa bit NULL,
    Ic_PermitirBonificacaoDoacaoBrinde bit NULL,
    Ic_PermitirCompra bit NULL,
    Ic_PermitirDevolucaoComodato bit NULL,
    Ic_PermitirDevolucaoCompra bit NULL,
    Ic_PermitirDevolucaoDemonstracao bit NULL,
    Ic_PermitirDevolucaoGarantia bit NULL,
    Ic_PermitirNotaDeCupom bit NULL,
    Ic_PermitirOutrasSaida bit NULL,
    Ic_PermitirPerdaRouboOuDeterioracao bit NULL,
    Ic_PermitirReclamacaoGarantia bit NULL,
    Ic_PermitirRemessaConserto bit NULL,
    Ic_PermitirTransferenciaEntreFiliais bit NULL,
    Ic_PermitirVendaAntecipada bit NULL,
    Ic_PermitirVendaComercializacao bit NULL,
    Ic_PermitirVendaImobilizado bit NULL,
    Ic_Sincronizado bit NULL,
    Ic_Utilizado bit NULL,
    No_LayOutNF int NULL,
    No_Sequencial int NULL,
    Tp_Emissao int NULL,
    Tp_Numeracao int NULL,
    Cd_Produto int NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    No_CheckSumPAF int NULL,
    No_Tipo int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoNF)
);

CREATE TABLE TipoParametroEmpresaUsuaria (
    Cd_TipoParametroEmpresaUsuaria int NOT NULL,
    Nm_TipoParametroEmpresaUsuaria varchar(50) NULL,
    PRIMARY KEY (Cd_TipoParametroEmpresaUsuaria)
);

CREATE TABLE TipoRecebimento (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_AdministradoraFidelidade int NULL,
    Cd_BandeiraCartao int NULL,
    Cd_GrupoTipoRecebimento int NULL,
    Cd_TipoRecebimento int NOT NULL,
    Ds_CadastroECF varchar(20) NULL,
    Fl_AceitarDataAtual bit NULL,
    Fl_AceitarDataFutura bit NULL,
    Fl_AceitarDataPassada bit NULL,
    Fl_AceitarDuplicidade bit NULL,
    Fl_AceitarValorNegativo bit NULL,
    Fl_AceitarValorPositivo bit NULL,
    Fl_AvisarParaAnotaNumero bit NULL,
    Fl_DigAgencia bit NULL,
    Fl_DigBanco bit NULL,
    Fl_DigCmc7 bit NULL,
    Fl_DigConta bit NULL,
    Fl_DigNumero bit NULL,
    Fl_DigOperacao bit NULL,
    Fl_DisCobranca bit NULL,
    Fl_DisParaSuprimento bit NULL,
    Fl_eCartaFrete bit NULL,
    Fl_eCheque bit NULL,
    Fl_eChequeTroco bit NULL,
    Fl_eChequeTrocoRetornado bit NULL,
    Cd_ModoAutorizacaoRecebimento int NULL,
    Fl_eTransferenciaBanco bit NULL,
    Fl_eValeTrocoCartaFrete bit NULL,
    Fl_PermitidoTroco bit NULL,
    Fl_PermitirTrocoNaVenda bit NULL,
    Fl_SomarNoFaturamento bit NULL,
    Ic_eGeradoDeTefOuTecban bit NULL,
    Ic_EHaverEmitido bit NULL,
    Ic_EHaverRecebido bit NULL,
    Ic_EResgateFidelidade bit NULL,
    Ic_ExigirRecebimentoMesmoValorCompra bit NULL,
    Ic_PermitirSomenteUmCombustivelPorCupom bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_Mensagem varchar(255) NULL,
    Nm_TipoRecebimento varchar(40) NULL,
    No_ChecksumPAF int NULL,
    No_SequenciaColunaRelatorioRecebimentos int NULL,
    No_TipoPagamento int NULL,
    No_TipoVencimento int NULL,
    Vl_AdmitidoDiferencaValorCompraERecebimento decimal(18,4) NULL,
    No_FormaPagamentoNfe int NULL,
    No_TipoIntegracaoRecebimento int NULL,
    Ic_AceitoPOS bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Cd_Bico int NULL,
    Cd_ConPag int NULL,
    Cd_Produto int NULL,
    Cd_TipoVenda int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoRecebimento)
);

CREATE TABLE TipoRecebimentoAceitoEmTipoVenda (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoRecebimento int NOT NULL,
    Cd_TipoVenda int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoRecebimento, Cd_TipoVenda)
);

CREATE TABLE TipoRecebimentoECF (
    Cd_TipoRecebimentoECF int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoRecebimentoECF varchar(25) NULL,
    No_ChecksumPAF int NULL,
    PRIMARY KEY (Cd_TipoRecebimentoECF)
);

CREATE TABLE TipoRecebimentoIntegracao (
    Cd_Operadora int NULL,
    Cd_TipoRecebimento int NULL,
    Cd_TipoRecebimentoIntegracao int NULL,
    Ic_Sincronizado bit NULL,
    Cd_PessoaUsuaria int NULL
);

CREATE TABLE TipoResumoVendaEDI (
    DsTipoNaAdministradoraEDI varchar(4) NOT NULL,
    DsTipoResumoVendaEDI varchar(50) NULL,
    IdAdministradoraCartao int NOT NULL,
    PRIMARY KEY (DsTipoNaAdministradoraEDI, IdAdministradoraCartao)
);

CREATE TABLE TipoSaidaCheque (
    Cd_Banco int NULL,
    Cd_SaidaCheque int NOT NULL,
    Fl_AceitarChDataFutura bit NULL,
    Fl_DigAgencia bit NULL,
    Fl_DigConta bit NULL,
    Fl_DigFornecedor bit NULL,
    Fl_PedirConfirmacaoChDataFutura bit NULL,
    Fl_SaidaParaBanco bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_SaidaCheque varchar(35) NULL,
    No_LayOutExportacao int NULL,
    No_Relatorio int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_SaidaCheque)
);

CREATE TABLE TipoSangria (
    Cd_Agencia int NULL,
    Cd_Banco int NULL,
    Cd_Conta int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoSangria int NOT NULL,
    Ds_Identificacao varchar(30) NULL,
    Ic_Ativo bit NULL,
    Ic_ExigirIdentificacao bit NULL,
    Ic_PermitidoCheque bit NULL,
    Ic_PermitidoEspecie bit NULL,
    Ic_PermitidoRecebiveis bit NULL,
    Ic_Sincronizado bit NULL,
    Nm_TipoSangria varchar(30) NULL,
    No_DestinoValoresEmEspecie int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoSangria)
);

CREATE TABLE TipoVenda (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoVenda int NOT NULL,
    Ds_TipoVenda varchar(60) NULL,
    Ic_Ativo bit NULL,
    Ic_ExigirCliente bit NULL,
    Ic_GerarNfNaVenda bit NULL,
    Ic_Sincronizado bit NULL,
    No_FormaRecebimento int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TipoVenda)
);

CREATE TABLE TituloEPatente (
    Cd_TituloEPatente int NOT NULL,
    Ic_Sincronizado bit NULL,
    Nm_AbreviacaoTituloEPatente varchar(15) NULL,
    Nm_TituloEPatente varchar(50) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_TituloEPatente)
);

CREATE TABLE TransacaoPosSitef (
    Cd_PessoaUsuaria int NULL,
    Cd_Abastecimento int NULL,
    Cd_Caixa int NULL,
    Cd_Funcionario int NULL,
    Cd_TipoRecebimento int NULL,
    Nm_TipoRecebimento varchar(150) NULL,
    TERMINAL varchar(8) NULL,
    NUMERO_SERIE varchar(255) NULL,
    VERSAO_APL varchar(255) NULL,
    MODALIDADE_APL varchar(255) NULL,
    No_TransacaoTEF int NULL,
    Cd_ResgateFidelidadeAdministradora int NULL,
    Ds_Identificacao varchar(20) NULL,
    No_Andamento int NULL,
    Ic_Sincronizado bit NULL
);

CREATE TABLE TransacaoTEF (
    Cd_PessoaUsuaria int NOT NULL,
    Dt_Transacao datetime NULL,
    Hr_TransacaoHost datetime NULL,
    Hr_TransacaoLocal datetime NULL,
    Ic_ConciliadoComExtratoEletronicoCartao char(1) NULL,
    Ic_Sincronizado bit NULL,
    Nm_Bandeira varchar(25) NULL,
    Nm_Rede varchar(30) NULL,
    No_BDFezAtualizacao bigint NULL,
    No_BinCartao int NULL,
    No_OrigemTransacao int NULL,
    No_Recebimento int NULL,
    No_TipoParcelamento int NULL,
    No_TipoTransacao int NULL,
    No_Transacao varchar(12) NULL,
    No_TransacaoCancelada varchar(255) NULL,
    No_TransacaoTEF int NOT NULL,
    No_TransacaoTEFDeCancelamento int NULL,
    Qt_Parcelas int NULL,
    Vl_Desconto decimal(18,4) NULL,
    Vl_Transacao decimal(18,4) NULL,
    Vl_Troco decimal(18,4) NULL,
    No_BinCartao2 int NULL,
    No_Identificacao int NULL,
    No_AndamentoTransacaoTEF int NULL,
    Nm_Portador varchar(50) NULL,
    Ds_Autorizacao varchar(20) NULL,
    Cd_Abastecimento int NULL,
    Ds_MensagemOperador varchar(max) NULL,
    Ds_ImpressaoVia1 varchar(255) NULL,
    Ds_ImpressaoVia2 varchar(255) NULL,
    Cd_TipoNF int NULL,
    No_Nota bigint NULL,
    Cd_ContaAReceber int NULL,
    Cd_Caixa int NULL,
    Ic_PreRecebimento bit NULL,
    Cd_BandeiraSitef int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, No_TransacaoTEF)
);

CREATE TABLE TransferenciaAlmoxarifado (
    Cd_AlmoxarifadoEntrada int NULL,
    Cd_AlmoxarifadoSaida int NULL,
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TransferenciaAlmoxarifado int NOT NULL,
    Dt_TransferenciaAlmoxarifado datetime NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TransferenciaAlmoxarifado)
);

CREATE TABLE TransferenciaBanco (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TransferenciaBanco int NOT NULL,
    Dt_TransferenciaBanco datetime NULL,
    Ic_Sincronizado bit NULL,
    No_LanCcBancariaDestino int NULL,
    No_LanCcBancariaOrigem int NULL,
    Cd_PessoaUsuariaDestino int NULL,
    Cd_PessoaUsuariaOrigem int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TransferenciaBanco)
);

CREATE TABLE Transportador (
    Cd_Pessoa int NOT NULL,
    No_TipoProprietario int NULL,
    No_RNTRC int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_Pessoa)
);

CREATE TABLE TributosDespesa (
    Cd_Cfop int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Ic_Sincronizado bit NULL,
    No_Despesa int NOT NULL,
    No_SitTributaria varchar(3) NOT NULL,
    Tx_Icms decimal(18,4) NOT NULL,
    Vl_Icms decimal(18,4) NULL,
    Vl_TotalItem decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cfop, Cd_PessoaUsuaria, No_Despesa, No_SitTributaria, Tx_Icms)
);

CREATE TABLE TrocaDeCheque (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TrocaDeCheque int NOT NULL,
    Dt_TrocaDeCheque datetime NULL,
    No_RecebimentoCheque int NULL,
    No_LancamentoCaixaGeral int NULL,
    Ic_Sincronizado char(18) NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_TrocaDeCheque)
);

CREATE TABLE UF (
    Cd_UF int NOT NULL,
    Cd_UfIBGE int NULL,
    Ds_PerfilPAF varchar(2) NULL,
    Ds_SiglaUF varchar(2) NULL,
    Ic_Sincronizado bit NULL,
    Nm_UF varchar(25) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_UF)
);

CREATE TABLE Unidade (
    Cd_Unidade varchar(2) NOT NULL,
    Ds_UnidadeMedida varchar(20) NULL,
    Ic_Sincronizado bit NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_TipoNF int NULL,
    No_CheckSumPAF int NULL,
    No_Nota bigint NULL,
    PRIMARY KEY (Cd_Unidade)
);

CREATE TABLE Usuario (
    Cd_Funcionario int NULL,
    Cd_PessoaUsuaria int NULL,
    Cd_Usuario int NULL,
    Ds_CriptoSenha varchar(32) NULL,
    Fl_DescontoAbastecimento varchar(1) NULL,
    FlCBancos_A varchar(1) NULL,
    FlcBancos_C varchar(1) NULL,
    FlcBancos_E varchar(1) NULL,
    FlCBancos_I varchar(1) NULL,
    FlCBicos_A varchar(1) NULL,
    FlCBicos_C varchar(1) NULL,
    FlCBicos_E varchar(1) NULL,
    FlCBicos_I varchar(1) NULL,
    FlcCarCob_A varchar(1) NULL,
    FlcCarCob_C varchar(1) NULL,
    FlcCarCob_E varchar(1) NULL,
    FlcCarCob_I varchar(1) NULL,
    FlCCartao_A varchar(1) NULL,
    FlCCartao_C varchar(1) NULL,
    FlCCartao_E varchar(1) NULL,
    FlCCartao_I varchar(1) NULL,
    FlCCliente_A varchar(1) NULL,
    FlCCliente_C varchar(1) NULL,
    FlCCliente_E varchar(1) NULL,
    FlCCliente_I varchar(1) NULL,
    FlcClienteCobBloq_I varchar(1) NULL,
    FlcClienteCom_I varchar(1) NULL,
    FlCClienteCred_I varchar(1) NULL,
    FlCClienteLibCredito_I varchar(1) NULL,
    FlCClienteLibVendaCupomAssinado_I varchar(1) NULL,
    FlCConBan_A varchar(1) NULL,
    FlCConBan_C varchar(1) NULL,
    FlCConBan_E varchar(1) NULL,
    FlCConBan_I varchar(1) NULL,
    FlcCondEspecialPreco_U varchar(1) NULL,
    FlCFornecedor_A varchar(1) NULL,
    FlCFornecedor_C varchar(1) NULL,
    FlCFornecedor_E varchar(1) NULL,
    FlCFornecedor_I varchar(1) NULL,
    FlCFuncionario_A varchar(1) NULL,
    FlCFuncionario_C varchar(1) NULL,
    FlCFuncionario_E varchar(1) NULL,
    FlCFuncionario_I varchar(1) NULL,
    FlCLiberarLimiteCreditoAcimaValorPadrao_I varchar(1) NULL,
    FlCPonVen_A varchar(1) NULL,
    FlCPonVen_C varchar(1) NULL,
    FlCPonVen_E varchar(1) NULL,
    FlCPonVen_I varchar(1) NULL,
    FlCProdutos_A varchar(1) NULL,
    FlCProdutos_C varchar(1) NULL,
    FlCProdutos_E varchar(1) NULL,
    FlCProdutos_I varchar(1) NULL,
    FlCSecoes_A varchar(1) NULL,
    FlCSecoes_C varchar(1) NULL,
    FlCSecoes_E varchar(1) NULL,
    FlCSecoes_I varchar(1) NULL,
    FlCUsuarios_A varchar(1) NULL,
    FlCUsuarios_C varchar(1) NULL,
    FlCUsuarios_E varchar(1) NULL,
    FlCUsuarios_I varchar(1) NULL,
    FlCVeiculos_A varchar(1) NULL,
    FlCVeiculos_C varchar(1) NULL,
    FlCVeiculos_E varchar(1) NULL,
    FlCVeiculos_I varchar(1) NULL,
    FlEFaturamento_U varchar(1) NULL,
    FlEFecDiario_A varchar(1) NULL,
    FlEFecDiario_C varchar(1) NULL,
    FlEFecDiario_E varchar(1) NULL,
    FlEFecDiario_I varchar(1) NULL,
    FlmCaixaConferencia_U varchar(1) NULL,
    FlMCobrancas_A varchar(1) NULL,
    FlMCobrancas_C varchar(1) NULL,
    FlMCobrancas_E varchar(1) NULL,
    FlMCobrancas_I varchar(1) NULL,
    FlMColetaDeSangria_A varchar(1) NULL,
    FlMColetaDeSangria_C varchar(1) NULL,
    FlMColetaDeSangria_E varchar(1) NULL,
    FlMColetaDeSangria_I varchar(1) NULL,
    FlMConCor_A varchar(1) NULL,
    FlMConCor_C varchar(1) NULL,
    FlMConCor_E varchar(1) NULL,
    FlMConCor_I varchar(1) NULL,
    FlMConferenciaDeColetaDeSangria_A varchar(1) NULL,
    FlMConferenciaDeColetaDeSangria_C varchar(1) NULL,
    FlMConferenciaDeColetaDeSangria_E varchar(1) NULL,
    FlMConferenciaDeColetaDeSangria_I varchar(1) NULL,
    FlMConPag_A varchar(1) NULL,
    FlMConPag_C varchar(1) NULL,
    FlMConPag_E varchar(1) NULL,
    FlMConPag_I varchar(1) NULL,
    FlMContasAPagar_A varchar(1) NULL,
    FlMContasAPagar_C varchar(1) NULL,
    FlMContasAPagar_E varchar(1) NULL,
    FlMContasAPagar_I varchar(1) NULL,
    FlMContasReceberLibJuros_I varchar(1) NULL,
    FlMCupomFiscal_A varchar(1) NULL,
    FlMCupomFiscal_C varchar(1) NULL,
    FlMCupomFiscal_E varchar(1) NULL,
    FlMCupomFiscal_I varchar(1) NULL,
    FlMDespesas_A varchar(1) NULL,
    FlMDespesas_C varchar(1) NULL,
    FlMDespesas_E varchar(1) NULL,
    FlMDespesas_I varchar(1) NULL,
    FlMEmprestimo_A varchar(1) NULL,
    FlMEmprestimo_C varchar(1) NULL,
    FlMEmprestimo_E varchar(1) NULL,
    FlMEmprestimo_I varchar(1) NULL,
    FlMFecCai_A varchar(1) NULL,
    FlMFecCai_C varchar(1) NULL,
    FlMFecCai_E varchar(1) NULL,
    FlMFecCai_I varchar(1) NULL,
    FlMInventarioDeEstoque_A varchar(1) NULL,
    FlMInventarioDeEstoque_C varchar(1) NULL,
    FlMInventarioDeEstoque_E varchar(1) NULL,
    FlMInventarioDeEstoque_I varchar(1) NULL,
    FlMLanBan_A varchar(1) NULL,
    FlMLanBan_C varchar(1) NULL,
    FlMLanBan_E varchar(1) NULL,
    FlMLanBan_I varchar(1) NULL,
    FlMLiberarChequeRestricao varchar(1) NULL,
    FlMNotaEntrada_A varchar(1) NULL,
    FlMNotaEntrada_C varchar(1) NULL,
    FlMNotaEntrada_E varchar(1) NULL,
    FlMNotaEntrada_I varchar(1) NULL,
    FlMNotaSaida_A varchar(1) NULL,
    FlMNotaSaida_C varchar(1) NULL,
    FlMNotaSaida_E varchar(1) NULL,
    FlMNotaSaida_I varchar(1) NULL,
    FlMOS_A varchar(1) NULL,
    FlMOS_C varchar(1) NULL,
    FlMOS_E varchar(1) NULL,
    FlMOS_I varchar(1) NULL,
    FlMPagamentos_I varchar(1) NULL,
    FlMPermitidoAfericoes varchar(1) NULL,
    FlMPosFin_I varchar(1) NULL,
    FlMTraEst_A varchar(1) NULL,
    FlMTraEst_C varchar(1) NULL,
    FlMTraEst_E varchar(1) NULL,
    FlMTraEst_I varchar(1) NULL,
    FlPermitidoRelAbastecimentos varchar(1) NULL,
    FlPermitidoRelAfericoes varchar(1) NULL,
    FlPermitidoRelCaixaGeral varchar(1) NULL,
    FlPermitidoRelCaixasVendasRecebimentos varchar(1) NULL,
    FlPermitidoRelCapitalDeGiro varchar(1) NULL,
    FlPermitidoRelCheques varchar(1) NULL,
    FlPermitidoRelClientes varchar(1) NULL,
    FlPermitidoRelCompras varchar(1) NULL,
    FlPermitidoRelConciliacaoDosTanques varchar(1) NULL,
    FlPermitidoRelContasAPagar varchar(1) NULL,
    FlPermitidoRelContasAReceber varchar(1) NULL,
    FlPermitidoRelControleDeentradas varchar(1) NULL,
    FlPermitidoRelCuponsFiscais varchar(1) NULL,
    FlPermitidoRelDespesas varchar(1) NULL,
    FlPermitidoRelEstoque varchar(1) NULL,
    FlPermitidoRelEstoqueDeCombustiveis varchar(1) NULL,
    FlPermitidoRelFaturamento varchar(1) NULL,
    FlPermitidoRelHistoricoPrecosCombustiveis varchar(1) NULL,
    FlPermitidoRelInadimplencia varchar(1) NULL,
    FlPermitidoRelLMC varchar(1) NULL,
    FlPermitidoRelMovimentoDeCombustiveis varchar(1) NULL,
    FlPermitidoRelNotasDeEntrada varchar(1) NULL,
    FlPermitidoRelNotasDeSaida varchar(1) NULL,
    FlPermitidoRelPagamentos varchar(1) NULL,
    FlPermitidoRelPrecoNegociado varchar(1) NULL,
    FlPermitidoRelPrecos varchar(1) NULL,
    FlPermitidoRelPrecoVendaMargem varchar(1) NULL,
    FlPermitidoRelRecebimentoVendas varchar(1) NULL,
    FlPermitidoRelSugestaoDeCompra varchar(1) NULL,
    FlPermitidoRelVeiculos varchar(1) NULL,
    FlPermitidoRelVendas varchar(1) NULL,
    FlRBalancete_I varchar(1) NULL,
    Ic_AlterarCaixaGeral varchar(1) NULL,
    Ic_AlterarCartaFrete varchar(1) NULL,
    Ic_ConsultarCaixaGeral varchar(1) NULL,
    Ic_ConsultarCartaFrete varchar(1) NULL,
    Ic_DefinirLimiteCredito varchar(1) NULL,
    Ic_ExcluirCaixaGeral varchar(1) NULL,
    Ic_ExcluirCartaFrete varchar(1) NULL,
    Ic_IncluirCaixaGeral varchar(1) NULL,
    Ic_IncluirCartaFrete varchar(1) NULL,
    Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom bit NULL,
    Ic_PermitidoConciliarBanco varchar(1) NULL,
    Ic_PermitidoConciliarCaixaGeral varchar(1) NULL,
    Ic_PermitidoCorrigirValorDasSangrias varchar(1) NULL,
    Ic_PermitidoDesconciliarBanco varchar(1) NULL,
    Ic_PermitidoDesconciliarCaixaGeral varchar(1) NULL,
    Ic_PermitidoVisualizarEstoqueNoInventario varchar(1) NULL,
    Ic_PermitirConciliarTanques varchar(1) NULL,
    Ic_PermitirLancarOutrosDebitosEOutrosCreditos varchar(1) NULL,
    Ic_PermitirTransferirEmbalagem varchar(1) NULL,
    Ic_PermitirVerAbastecimentoOutrosNoPDV varchar(1) NULL,
    Ic_Sincronizado bit NULL,
    Nm_Usuario varchar(20) NULL,
    No_NivelAcessoUsuario int NULL,
    Tx_MaximoDescontoCF decimal(18,4) NULL,
    Tx_MaximoDescontoItemCF decimal(18,4) NULL,
    Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv varchar(1) NULL,
    FlMEntregador_C varchar(1) NULL,
    FlMEntregador_E varchar(1) NULL,
    FlMEntregador_I varchar(1) NULL,
    FlMEntregador_A varchar(1) NULL,
    Ic_AndamentoPedido varchar(1) NULL,
    Ic_ParametroFidelidade varchar(1) NULL,
    Ic_RegraPontuacao_I varchar(1) NULL,
    Ic_RegraPontuacao_A varchar(1) NULL,
    Ic_RegraPontuacao_C varchar(1) NULL,
    Ic_RegraPontuacao_E varchar(1) NULL,
    Ic_ClienteFidelidade_I varchar(1) NULL,
    Ic_ClienteFidelidade_A varchar(1) NULL,
    Ic_ClienteFidelidade_C varchar(1) NULL,
    Ic_ClienteFidelidade_E varchar(1) NULL,
    Ic_EtiquetaRFID_I varchar(1) NULL,
    Ic_EtiquetaRFID_A varchar(1) NULL,
    Ic_EtiquetaRFID_C varchar(1) NULL,
    Ic_EtiquetaRFID_E varchar(1) NULL,
    Ic_PontosFidelidade_I varchar(1) NULL,
    Ic_PontosFidelidade_A varchar(1) NULL,
    Ic_PontosFidelidade_C varchar(1) NULL,
    Ic_PontosFidelidade_E varchar(1) NULL,
    Ic_ResgateFidelidade_I varchar(1) NULL,
    Ic_ResgateFidelidade_A varchar(1) NULL,
    Ic_ResgateFidelidade_C varchar(1) NULL,
    Ic_ResgateFidelidade_E varchar(1) NULL,
    Ic_Brinde_I varchar(1) NULL,
    Ic_Brinde_A varchar(1) NULL,
    Ic_Brinde_C varchar(1) NULL,
    Ic_Brinde_E varchar(1) NULL,
    Ds_VariavelDeAmbiente varchar(5000) NULL,
    Ic_Abastecimento_C varchar(1) NULL,
    Ic_Adquirente_A varchar(1) NULL,
    Ic_Adquirente_C varchar(1) NULL,
    Ic_Adquirente_E varchar(1) NULL,
    Ic_Adquirente_I varchar(1) NULL,
    Ic_ChequeTroco_A varchar(1) NULL,
    Ic_ChequeTroco_C varchar(1) NULL,
    Ic_ChequeTroco_E varchar(1) NULL,
    Ic_ChequeTroco_I varchar(1) NULL,
    Ic_ConciliacaoCartao_A varchar(1) NULL,
    Ic_ConciliacaoCartao_C varchar(1) NULL,
    Ic_Ctrc_A varchar(1) NULL,
    Ic_Ctrc_C varchar(1) NULL,
    Ic_Ctrc_E varchar(1) NULL,
    Ic_Ctrc_I varchar(1) NULL,
    Ic_Deposito_A varchar(1) NULL,
    Ic_Deposito_C varchar(1) NULL,
    Ic_Deposito_E varchar(1) NULL,
    Ic_Deposito_I varchar(1) NULL,
    Ic_Estoque_C varchar(1) NULL,
    Ic_EventoFolhaPagamento_A varchar(1) NULL,
    Ic_EventoFolhaPagamento_C varchar(1) NULL,
    Ic_EventoFolhaPagamento_E varchar(1) NULL,
    Ic_EventoFolhaPagamento_I varchar(1) NULL,
    Ic_ExportacaoArquivoFiscal varchar(1) NULL,
    Ic_FolhaPagamento_A varchar(1) NULL,
    Ic_FolhaPagamento_C varchar(1) NULL,
    Ic_FolhaPagamento_E varchar(1) NULL,
    Ic_FolhaPagamento_I varchar(1) NULL,
    Ic_GradeComissao_A varchar(1) NULL,
    Ic_GradeComissao_C varchar(1) NULL,
    Ic_Haver_C varchar(1) NULL,
    Ic_Inadimplencia_C varchar(1) NULL,
    Ic_InformacoesGerenciaisEResultado varchar(1) NULL,
    Ic_LancamentoPontoProgramaFidelidade_A varchar(1) NULL,
    Ic_LancamentoPontoProgramaFidelidade_C varchar(1) NULL,
    Ic_LancamentoPontoProgramaFidelidade_E varchar(1) NULL,
    Ic_LancamentoPontoProgramaFidelidade_I varchar(1) NULL,
    Ic_MovimentoCombustivel_C varchar(1) NULL,
    Ic_NegociacaoPreco_A varchar(1) NULL,
    Ic_NegociacaoPreco_C varchar(1) NULL,
    Ic_NegociacaoPreco_E varchar(1) NULL,
    Ic_NegociacaoPreco_I varchar(1) NULL,
    Ic_Pagamento_C varchar(1) NULL,
    Ic_Preco_C varchar(1) NULL,
    Ic_Recebimento_C varchar(1) NULL,
    Ic_Receita_A varchar(1) NULL,
    Ic_Receita_C varchar(1) NULL,
    Ic_Receita_E varchar(1) NULL,
    Ic_Receita_I varchar(1) NULL,
    Ic_ResgateCheque_A varchar(1) NULL,
    Ic_ResgateCheque_C varchar(1) NULL,
    Ic_ResgateCheque_E varchar(1) NULL,
    Ic_ResgateCheque_I varchar(1) NULL,
    Ic_Resultado_C varchar(1) NULL,
    Ic_Saque_A varchar(1) NULL,
    Ic_Saque_C varchar(1) NULL,
    Ic_Saque_E varchar(1) NULL,
    Ic_Saque_I varchar(1) NULL,
    Qt_MaximoDiasPermitidoGerarNfeDeNfce int NULL,
    Ic_IncluirFechamentoCartao varchar(1) NULL,
    Ic_AlterarFechamentoCartao varchar(1) NULL,
    Ic_ConsultarFechamentoCartao varchar(1) NULL,
    Ic_ExcluirFechamentoCartao varchar(1) NULL,
    Ic_ExcluirItemDeNfce varchar(1) NULL,
    Ic_CancelarNfce char(1) NULL,
    Ic_InutilizarNfce char(1) NULL,
    Ic_PermitidoInformarDataAberturaCaixaNoGerencial varchar(1) NULL,
    IdUsuario int NULL,
    DsHashSenha varchar(32) NULL,
    IdGrupoUsuario int NULL,
    NmUsuario varchar(20) NULL,
    No_CheckSumPAF int NULL
);

CREATE TABLE UsuarioCliente (
    Cd_PessoaUsuaria int NULL,
    Cd_Cliente int NULL,
    Ds_Email varchar(60) NULL,
    No_NivelAcesso int NULL,
    Ds_CriptoSenha varchar(32) NULL,
    Ic_AlterarSenhaProximoAcesso bit NULL,
    DsEmail varchar(200) NULL,
    DsTelefone varchar(59) NULL,
    IdCliente int NULL,
    IdUsuarioCliente int NULL,
    NmUsuarioCliente varchar(20) NULL
);

CREATE TABLE UsuarioExterno (
    DsCPF varchar(11) NULL,
    IdUsuarioExterno int NOT NULL,
    DsTelefone varchar(11) NULL,
    PRIMARY KEY (IdUsuarioExterno)
);

CREATE TABLE Vale (
    Cd_Caixa int NULL,
    Cd_Cliente int NULL,
    Cd_ContaAReceber int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Vale int NOT NULL,
    Cd_Veiculo varchar(8) NULL,
    Ds_Cargo varchar(40) NULL,
    Ds_Vale varchar(300) NULL,
    Dt_Vale datetime NULL,
    Ic_Sincronizado bit NULL,
    Nm_Motorista varchar(40) NULL,
    Nm_PessoaAutorizou varchar(50) NULL,
    No_RecebimentoContrapartida int NULL,
    Vl_Vale decimal(18,4) NULL,
    Cd_CaixaOrigem int NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Vale)
);

-- Veiculo's columns in the table's order (1654's INSERT INTO Veiculo SELECT names them all).
CREATE TABLE Veiculo (
    Cd_PessoaUsuaria int NOT NULL,
    Cd_Veiculo varchar(8) NOT NULL,
    Nm_Marca varchar(30) NULL,
    Nm_IdCliente varchar(30) NULL,
    Nm_Cor varchar(30) NULL,
    Cd_Cliente int NULL,
    Nm_InfFreAba varchar(64) NULL,
    No_SituacaoCredito int NULL,
    Ds_SituacaoCredito varchar(50) NULL,
    Tx_DesPag decimal(18,4) NULL,
    Vl_Limite decimal(18,4) NULL,
    Fl_AbastecerSomento1VezDia int NULL,
    Ic_Sincronizado bit NULL,
    No_Atualizacao int NULL,
    No_BDFezAtualizacao bigint NULL,
    Cd_CentroDeCustoCliente int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_Veiculo)
);

CREATE TABLE VeiculoTransportador (
    Cd_VeiculoTransportador int NOT NULL,
    No_Propriedade int NULL,
    Ds_Placa varchar(7) NULL,
    No_TipoVeiculo int NULL,
    No_TipoRodado int NULL,
    No_TipoCarroceria int NULL,
    Qt_TaraKg int NULL,
    Qt_CapacidadeKg int NULL,
    Qt_CapacidadeM3 int NULL,
    Ds_Renavam varchar(11) NULL,
    Cd_UF int NULL,
    Ic_Sincronizado bit NULL,
    PRIMARY KEY (Cd_VeiculoTransportador)
);

CREATE TABLE VendaCartao (
    Cd_BandeiraCartao int NULL,
    Cd_ContaAReceber int NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_VendaCartao int NOT NULL,
    Dt_Fechamento datetime NULL,
    Dt_Vencimento datetime NULL,
    Ic_Fechada bit NULL,
    Ic_Sincronizado bit NULL,
    No_Parcela int NULL,
    No_Recebimento int NULL,
    Vl_VendaCartao decimal(18,4) NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_PessoaUsuaria, Cd_VendaCartao)
);

CREATE TABLE VendaCartaoPorCupomFiscal (
    Cd_Cartao int NOT NULL,
    Cd_PessoaUsuaria int NOT NULL,
    Cd_TipoCartao int NOT NULL,
    Dt_Aprovacao datetime NULL,
    Dt_Emissao datetime NOT NULL,
    Ic_Aprovado bit NULL,
    Ic_Sincronizado bit NULL,
    No_CupomFiscal int NOT NULL,
    No_Impressora int NOT NULL,
    No_CheckSumPAF int NULL,
    PRIMARY KEY (Cd_Cartao, Cd_PessoaUsuaria, Cd_TipoCartao, Dt_Emissao, No_CupomFiscal, No_Impressora)
);

-- Stored procedures the DAL code calls (CommandType.StoredProcedure), each from the newest upgrade script that
-- (re)defines it (ParametroDALSQL.*.vb, function _obterComandoAtualizarEstruturaDoBancoParaVersao<version>...), its
-- ALTER PROCEDURE written as CREATE PROCEDURE. Each CREATE PROCEDURE opens its own batch (GO).
GO
-- Estoque_AtualizarEstoque: script 1666 part 4
-- ============================================================
-- Author:		Fulano de Tal
-- Alter date: 19/10/2020
-- Description:	Alterada
-- ============================================================

CREATE PROCEDURE [dbo].[Estoque_AtualizarEstoque]
   @Cd_PessoaUsuaria As integer,
   @Dt_Inicio As Date,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   --BEGIN TRAN
   DECLARE @Cd_Produto As integer
   DECLARE @Cd_TipoKardex As integer
   DECLARE @Qt_Entradas Numeric(15,3)
   DECLARE @Vl_CustoMedioEntrada Money
   DECLARE @Qt_Saidas Numeric(15,3)
   DECLARE @Qt_EstoqueInicialCalculado Numeric(15,3)
   DECLARE @Vl_CustoMedioInicialCalculado Money
   DECLARE @Qt_EstoqueFinalCalculado Numeric(15,3)
   DECLARE @Vl_CustoMedioFinalCalculado Money
   DECLARE @Dt_Movimento As Date
   
   -- **************************************************************************************************************************
   -- INICIO: Para as sobras e as perdas, atribui ao Vl_Unitário o valor de custo da última compra
   Update Kardex
   SET    Vl_Unitario = IsNull((SELECT   TOP 1
                                         KardexUltimoCusto.Vl_Unitario
                                FROM     Kardex As KardexUltimoCusto
                                Where    KardexUltimoCusto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                                         And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10
                                         And KardexUltimoCusto.Cd_Produto = Kardex.Cd_Produto
                                         And KardexUltimoCusto.Dt_Movimento <= Kardex.Dt_Movimento
                                ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0)
   FROM   Kardex
          LEFT JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                     And Estoque.Cd_Produto = Kardex.Cd_Produto
                     And Estoque.Dt_Movimento = Kardex.Dt_Movimento
                     And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex
   WHERE  Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
          And Kardex.Cd_TipoMovimentoKardex IN (11,14,21,24)
          And Kardex.Vl_Unitario <> IsNull((SELECT   TOP 1
                                                     KardexUltimoCusto.Vl_Unitario
                                            FROM     Kardex As KardexUltimoCusto
                                            Where    KardexUltimoCusto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                                                     And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10
                                                     And KardexUltimoCusto.Cd_Produto = Kardex.Cd_Produto
                                                     And KardexUltimoCusto.Dt_Movimento <= Kardex.Dt_Movimento
                                            ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0)
   -- FIM: Para as sobras e as perdas, atribui ao Vl_Unitário o valor de custo da última compra
   -- **************************************************************************************************************************
   
   -- **************************************************************************************************************************
   -- INICIO Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque
   
   -- Excluir os Estoques sem Kardex
   BEGIN TRY

      DELETE IcmsStDoEstoque
	  FROM     Estoque
	           INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria
			              And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto
						  And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento
						  And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex
               LEFT JOIN Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria
                         And Kardex.Cd_Produto = Estoque.Cd_Produto
                         And Kardex.Dt_Movimento = Estoque.Dt_Movimento
                         And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex
      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Estoque.Dt_Movimento >= @Dt_Inicio
               And Kardex.Dt_Movimento IS NULL

      DELETE   Estoque
      FROM     Estoque
               LEFT JOIN Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria
                         And Kardex.Cd_Produto = Estoque.Cd_Produto
                         And Kardex.Dt_Movimento = Estoque.Dt_Movimento
                         And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex
      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Estoque.Dt_Movimento >= @Dt_Inicio
               And Kardex.Dt_Movimento IS NULL
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao excluir estoque sem Kardex (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
       
   -- Alterar o estoque, nos casos em que já existe a linha no Estoque
   BEGIN TRY
      SELECT   Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
              ,0 As Qt_EstoqueInicial
              ,0 As Vl_CustoMedioInicial
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Entradas
              ,Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                       Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                  Else 0
                                  End) /
                             Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                      Else 0
                                 End)
                    Else 0
               End As Vl_CustoMedioEntrada
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Saidas
              ,0 As Qt_EstoqueFinal
              ,0 As Vl_CustoMedioFinal
      INTO     #EstoqueAlterar
      FROM     Kardex
               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                          And Estoque.Cd_Produto = Kardex.Cd_Produto
                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento
                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Kardex.Dt_Movimento >= @Dt_Inicio
      GROUP BY Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
              ,Estoque.Qt_Entradas
              ,Estoque.Vl_CustoMedioEntrada
              ,Estoque.Qt_Saidas
      HAVING  (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End)) <> Estoque.Qt_Entradas
                   Or Convert(Money,(Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                                           Else 0
                                                      End) /
                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                                           Else 0
                                                      End)
                                          Else 0
                                     End)) <> Estoque.Vl_CustoMedioEntrada
                  Or (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                               Else 0
                          End)) <> Estoque.Qt_Saidas
        
      UPDATE   Estoque
      SET      Qt_EstoqueInicial = #EstoqueAlterar.Qt_EstoqueInicial,
               Vl_CustoMedioInicial = #EstoqueAlterar.Vl_CustoMedioInicial,
               Qt_Entradas = #EstoqueAlterar.Qt_Entradas,
               Vl_CustoMedioEntrada = #EstoqueAlterar.Vl_CustoMedioEntrada,
               Qt_Saidas = #EstoqueAlterar.Qt_Saidas,
               Qt_EstoqueFinal = #EstoqueAlterar.Qt_EstoqueFinal,
               Vl_CustoMedioFinal = #EstoqueAlterar.Vl_CustoMedioFinal
      FROM     #EstoqueAlterar
               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = #EstoqueAlterar.Cd_PessoaUsuaria
                          And Estoque.Cd_Produto = #EstoqueAlterar.Cd_Produto
                          And Estoque.Dt_Movimento = #EstoqueAlterar.Dt_Movimento
                          And Estoque.Cd_TipoKardex = #EstoqueAlterar.Cd_TipoKardex
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao alterar o estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
      
   -- Incluir o que não existe em Estoque
   BEGIN TRY
      INSERT INTO Estoque (
               Kardex.Cd_PessoaUsuaria
              ,Cd_Produto
              ,Dt_Movimento
              ,Cd_TipoKardex
              ,Qt_EstoqueInicial
              ,Vl_CustoMedioInicial
              ,Qt_Entradas
              ,Vl_CustoMedioEntrada
              ,Qt_Saidas
              ,Qt_EstoqueFinal
              ,Vl_CustoMedioFinal)
      SELECT   Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
              ,0 As Qt_EstoqueInicial
              ,0 As Vl_CustoMedioInicial
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Entradas
              ,Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                           Else 0
                                      End) /
                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                           Else 0
                                      End)
                    Else 0
               End As Vl_CustoMedioEntrada
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Saidas
              ,0 As Qt_EstoqueFinal
              ,0 As Vl_CustoMedioFinal
      FROM     Kardex
               LEFT JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                         And Estoque.Cd_Produto = Kardex.Cd_Produto
                         And Estoque.Dt_Movimento = Kardex.Dt_Movimento
                         And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Kardex.Dt_Movimento >= @Dt_Inicio
               And Estoque.Dt_Movimento IS NULL
      GROUP BY Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
      
      DROP TABLE #EstoqueAlterar
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao incluir estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   
   -- FIM Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque
   -- **************************************************************************************************************************
   
   -- **************************************************************************************************************************
   -- INICIO Calculo do estoque e do custo médio
   BEGIN TRY

      -- Obtém um combinação de produto e tipo Kardex que existe no banco de dados, mais abaixo vai ter um laça onde vai varrer
   -- cada uma dessas linhas para atualizar o estoque
      DECLARE Db_Cursor01 CURSOR FOR
                SELECT   Kardex.Cd_Produto,
                         Kardex.Cd_TipoKardex
                FROM     Kardex
                WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                         And Dt_Movimento >= @Dt_Inicio
                GROUP BY Kardex.Cd_PessoaUsuaria,
                         Kardex.Cd_Produto,
                         Kardex.Cd_TipoKardex
                ORDER BY 1,2

      OPEN Db_Cursor01
      
      FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex
      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
          BEGIN
              DECLARE Db_Cursor02 CURSOR FOR
                      SELECT   Dt_Movimento,
                               Qt_Entradas,
                               Vl_CustoMedioEntrada,
                               Qt_Saidas
                      FROM     Estoque
                      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                               And Estoque.Cd_Produto = @Cd_Produto
                               And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                               And Dt_Movimento >= @Dt_Inicio
                      ORDER BY Estoque.Dt_Movimento
      
              OPEN Db_Cursor02
              
              SET @Qt_EstoqueInicialCalculado = 0
              SET @Vl_CustoMedioInicialCalculado = 0
              SET @Qt_EstoqueFinalCalculado = 0
              SET @Vl_CustoMedioFinalCalculado = 0
      
              If Exists(SELECT TOP 1 
                                 Estoque.Qt_EstoqueFinal
                        FROM     Estoque
                        WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                 And Estoque.Cd_Produto = @Cd_Produto
                                 And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                 And Dt_Movimento < @Dt_Inicio
                        ORDER BY Dt_Movimento Desc)
                        SET @Qt_EstoqueFinalCalculado = (SELECT TOP 1 
                                                                  Estoque.Qt_EstoqueFinal
                                                         FROM     Estoque
                                                         WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                                  And Estoque.Cd_Produto = @Cd_Produto
                                                                  And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                                                  And Dt_Movimento < @Dt_Inicio
                                                         ORDER BY Dt_Movimento Desc) 
             
             If Exists(SELECT TOP 1 
                                Estoque.Vl_CustoMedioFinal
                       FROM     Estoque
                       WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                And Estoque.Cd_Produto = @Cd_Produto
                                And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                And Dt_Movimento < @Dt_Inicio
                       ORDER BY Dt_Movimento Desc)
                       SET @Vl_CustoMedioFinalCalculado = (SELECT TOP 1 
                                                                    Estoque.Vl_CustoMedioFinal
                                                           FROM     Estoque
                                                           WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                                    And Estoque.Cd_Produto = @Cd_Produto
                                                                    And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                                                    And Dt_Movimento < @Dt_Inicio
                                                           ORDER BY Dt_Movimento Desc) 
             
             FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas
                  WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
                      BEGIN
                          SET @Qt_EstoqueInicialCalculado    = @Qt_EstoqueFinalCalculado
                          SET @Vl_CustoMedioInicialCalculado = @Vl_CustoMedioFinalCalculado
                          SET @Qt_EstoqueFinalCalculado      = @Qt_EstoqueInicialCalculado + @Qt_Entradas - @Qt_Saidas
                          
                          IF @Qt_EstoqueFinalCalculado > 0
                              If @Qt_Entradas > 0
                                 BEGIN
                                     SET @Vl_CustoMedioFinalCalculado = Convert(Money,((@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) + (@Qt_Entradas * @Vl_CustoMedioEntrada)) /  (@Qt_EstoqueInicialCalculado + @Qt_Entradas))
                                     IF @Qt_EstoqueInicialCalculado < 0 Or (@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) < 0
                                        BEGIN
                                           SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada --@Vl_CustoMedioEntrada
                                        End
                                 End
                              Else
                                  SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioInicialCalculado
                          Else
                           If @Qt_Entradas > 0
                              SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada
                          
                          UPDATE Estoque
                          SET    Qt_EstoqueInicial = @Qt_EstoqueInicialCalculado,
                                 Vl_CustoMedioInicial = @Vl_CustoMedioInicialCalculado,
                                 Qt_EstoqueFinal = @Qt_EstoqueFinalCalculado,
                                 Vl_CustoMedioFinal = @Vl_CustoMedioFinalCalculado,
                                 Ic_Sincronizado = 0
                          WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                 And Cd_Produto = @Cd_Produto
                                 And Dt_Movimento = @Dt_Movimento
                                 And Cd_TipoKardex = @Cd_TipoKardex
                                 And (Qt_EstoqueFinal <> @Qt_EstoqueFinalCalculado
                                      Or Vl_CustoMedioFinal <> @Vl_CustoMedioFinalCalculado
                                      Or Qt_EstoqueInicial <> @Qt_EstoqueInicialCalculado
                                      Or Vl_CustoMedioInicial <> @Vl_CustoMedioInicialCalculado)
                 
                          FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas
                      END
           
             CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.
             DEALLOCATE Db_Cursor02
           
             FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex
          END   
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao calcular o estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   -- FIM Calculo do estoque e do custo médio
   -- **************************************************************************************************************************
   
   -- **************************************************************************************************************************
   -- INICIO Atualização do custo médio e do último custo no cadastro do produto
   BEGIN TRY
      Create Table #Custo(Cd_Produto int NOT NULL,
                          Vl_CustoMedio Money NOT NULL,
                          Vl_UltimoCusto Money NOT NULL)
      
      INSERT INTO #Custo
      SELECT InsumoProducao.Cd_Produto,
              InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1
                                                           Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal
                                                                Else Estoque.Vl_CustoMedioInicial
                                                           End
                                                  FROM     Estoque
                                                  WHERE    Estoque.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria
                                                           And Estoque.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo
                                                           And Estoque.Cd_TipoKardex = 1
                                                  ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,
              InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1
                                                           Kardex.Vl_Unitario
                                                  FROM     Kardex
                                                  WHERE    Kardex.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria
                                                           And Kardex.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo
                                                           And Kardex.Cd_TipoKardex = 1
                                                           And Kardex.Cd_TipoMovimentoKardex = 10
                                                  ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto
      FROM   InsumoProducao
      WHERE  InsumoProducao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
      
      INSERT INTO #Custo
      SELECT Produto.Cd_Produto,
              IsNull((SELECT   TOP 1
                               Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal
                                    Else Estoque.Vl_CustoMedioInicial
                               End
                      FROM     Estoque
                      WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                               And Estoque.Cd_Produto = Produto.Cd_Produto
                               And Estoque.Cd_TipoKardex = 1
                      ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,
              IsNull((SELECT   TOP 1
                               Kardex.Vl_Unitario
                      FROM     Kardex
                      WHERE    Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                               And Kardex.Cd_Produto = Produto.Cd_Produto
                               And Kardex.Cd_TipoKardex = 1
                               And Kardex.Cd_TipoMovimentoKardex = 10
                      ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto
      FROM   Produto
      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
      
      SELECT Cd_Produto,
             (SELECT   Sum(#Custo.Vl_CustoMedio) 
              FROM     #Custo
              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_CustoMedio,
             (SELECT   Sum(#Custo.Vl_UltimoCusto) 
              FROM     #Custo
              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_UltimoCusto,
             (SELECT   TOP 1 Qt_EstoqueFinal
              FROM     Estoque
              WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                       And Estoque.Cd_Produto = Produto.Cd_Produto
                       And Estoque.Cd_TipoKardex = 1
              ORDER BY Dt_Movimento Desc) As Qt_Estoque
      INTO   #CustoSomado
      FROM   Produto
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
      
      UPDATE Produto
      SET    Vl_CustoMedio  =  #CustoSomado.Vl_CustoMedio,
             Vl_UltimoCusto = #CustoSomado.Vl_UltimoCusto,
             Qt_Estoque     = #CustoSomado.Qt_Estoque
      FROM   Produto
             INNER JOIN #CustoSomado ON #CustoSomado.Cd_Produto = Produto.Cd_Produto
      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And (IsNull(Produto.Vl_CustoMedio,0) <>  #CustoSomado.Vl_CustoMedio
                  Or IsNull(Produto.Vl_UltimoCusto,0) <> #CustoSomado.Vl_UltimoCusto
                  Or IsNull(Produto.Qt_Estoque,0) <> #CustoSomado.Qt_Estoque)
      
      DROP TABLE #Custo
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao calcular do custo médio (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   -- FIM Atualização do custo médio e do último custo no cadastro do produto
   -- **************************************************************************************************************************

   --COMMIT
   SET @Ds_Erro = ''
   SET @No_Retorno = 0
   GOTO FIM
ERROS:
   --ROLLBACK
   SET @No_Retorno = 1

FIM:
   IF CURSOR_STATUS('local','Db_Cursor02') >= 0 Or CURSOR_STATUS('global','Db_Cursor02') >= 0
      CLOSE Db_Cursor02
   IF CURSOR_STATUS('local','Db_Cursor02') >= -1 Or CURSOR_STATUS('global','Db_Cursor02') >= -1
      DEALLOCATE Db_Cursor02
   IF CURSOR_STATUS('local','Db_Cursor01') >= 0 Or CURSOR_STATUS('global','Db_Cursor01') >= 0
      CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.
   IF CURSOR_STATUS('local','Db_Cursor01') >= -1 Or CURSOR_STATUS('global','Db_Cursor01') >= -1
      DEALLOCATE Db_Cursor01
GO
-- Estoque_AtualizarEstoquePorProduto: script 1442 part 3
-- ============================================================
-- Author:		Fulano Exemplo
-- Create date: 05/09/2019
-- Description:	Criada
-- ============================================================

CREATE PROCEDURE Estoque_AtualizarEstoquePorProduto
   @Cd_PessoaUsuaria As integer,
   @Cd_Produto As integer,
   @Qt_Estoque As Numeric(15,3) OUTPUT,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   --BEGIN TRAN
   DECLARE @Dt_Inicio As Date
   DECLARE @Cd_TipoKardex As integer
   DECLARE @Qt_Entradas Numeric(15,3)
   DECLARE @Vl_CustoMedioEntrada Money
   DECLARE @Qt_Saidas Numeric(15,3)
   DECLARE @Qt_EstoqueInicialCalculado Numeric(15,3)
   DECLARE @Vl_CustoMedioInicialCalculado Money
   DECLARE @Qt_EstoqueFinalCalculado Numeric(15,3)
   DECLARE @Vl_CustoMedioFinalCalculado Money
   DECLARE @Dt_Movimento As Date

   -- Fixa o tipo de Kardex que seerá atualizado, somente 1 (Mercadoria para revenda)
   SET @Cd_TipoKardex = 1

   -- Obtem a data de inicio
   SELECT @Dt_Inicio = DateAdd(day,1,Dt_UltimoFechamentoFiscal)
   FROM   EmpresaUsuaria with (nolock) 
   WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
   
   -- **************************************************************************************************************************
   -- INICIO Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque
   
   -- Excluir os Estoques sem Kardex
   BEGIN TRY
      DELETE   Estoque
      FROM     Estoque
               LEFT JOIN Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria
                         And Kardex.Cd_Produto = Estoque.Cd_Produto
                         And Kardex.Dt_Movimento = Estoque.Dt_Movimento
                         And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex
      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	           And Estoque.Cd_Produto = @Cd_Produto
               And Estoque.Dt_Movimento >= @Dt_Inicio
               And Kardex.Dt_Movimento IS NULL
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao excluir estoque sem Kardex (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
       
   -- Alterar o estoque, nos casos em que já existe a linha no Estoque
   BEGIN TRY
      SELECT   Kardex.Cd_PessoaUsuaria,
               Kardex.Cd_Produto,
               Kardex.Dt_Movimento,
               Kardex.Cd_TipoKardex,
               0 As Qt_EstoqueInicial,
               0 As Vl_CustoMedioInicial,
               Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Entradas,
               Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                       Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                  Else 0
                                  End) /
                             Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                      Else 0
                                 End)
                    Else 0
               End As Vl_CustoMedioEntrada,
               Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Saidas,
               0 As Qt_EstoqueFinal,
               0 As Vl_CustoMedioFinal
      INTO     #EstoqueAlterar
      FROM     Kardex
               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                          And Estoque.Cd_Produto = Kardex.Cd_Produto
                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento
                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	           And Kardex.Cd_Produto = @Cd_Produto
               And Kardex.Dt_Movimento >= @Dt_Inicio
      GROUP BY Kardex.Cd_PessoaUsuaria,
               Kardex.Cd_Produto,
               Kardex.Dt_Movimento,
               Kardex.Cd_TipoKardex,
               Estoque.Qt_Entradas,
               Estoque.Vl_CustoMedioEntrada,
               Estoque.Qt_Saidas
      HAVING  (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End)) <> Estoque.Qt_Entradas
                   Or Convert(Money,(Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                                           Else 0
                                                      End) /
                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                                           Else 0
                                                      End)
                                          Else 0
                                     End)) <> Estoque.Vl_CustoMedioEntrada
                  Or (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                               Else 0
                          End)) <> Estoque.Qt_Saidas
        
      UPDATE   Estoque
      SET      Qt_EstoqueInicial = #EstoqueAlterar.Qt_EstoqueInicial,
               Vl_CustoMedioInicial = #EstoqueAlterar.Vl_CustoMedioInicial,
               Qt_Entradas = #EstoqueAlterar.Qt_Entradas,
               Vl_CustoMedioEntrada = #EstoqueAlterar.Vl_CustoMedioEntrada,
               Qt_Saidas = #EstoqueAlterar.Qt_Saidas,
               Qt_EstoqueFinal = #EstoqueAlterar.Qt_EstoqueFinal,
               Vl_CustoMedioFinal = #EstoqueAlterar.Vl_CustoMedioFinal
      FROM     #EstoqueAlterar
               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = #EstoqueAlterar.Cd_PessoaUsuaria
                          And Estoque.Cd_Produto = #EstoqueAlterar.Cd_Produto
                          And Estoque.Dt_Movimento = #EstoqueAlterar.Dt_Movimento
                          And Estoque.Cd_TipoKardex = #EstoqueAlterar.Cd_TipoKardex
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao alterar o estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
      
   -- Incluir o que não existe em Estoque
   BEGIN TRY
      INSERT INTO Estoque (
               Kardex.Cd_PessoaUsuaria
              ,Cd_Produto
              ,Dt_Movimento
              ,Cd_TipoKardex
              ,Qt_EstoqueInicial
              ,Vl_CustoMedioInicial
              ,Qt_Entradas
              ,Vl_CustoMedioEntrada
              ,Qt_Saidas
              ,Qt_EstoqueFinal
              ,Vl_CustoMedioFinal)
      SELECT   Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
              ,0 As Qt_EstoqueInicial
              ,0 As Vl_CustoMedioInicial
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Entradas
              ,Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then 
                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)
                                           Else 0
                                      End) /
                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade
                                           Else 0
                                      End)
                    Else 0
               End As Vl_CustoMedioEntrada
              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade
                        Else 0
                   End) As Qt_Saidas
              ,0 As Qt_EstoqueFinal
              ,0 As Vl_CustoMedioFinal
      FROM     Kardex
               LEFT JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria
                         And Estoque.Cd_Produto = Kardex.Cd_Produto
                         And Estoque.Dt_Movimento = Kardex.Dt_Movimento
                         And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	           And Kardex.Cd_Produto = @Cd_Produto
               And Kardex.Dt_Movimento >= @Dt_Inicio
               And Estoque.Dt_Movimento IS NULL
      GROUP BY Kardex.Cd_PessoaUsuaria
              ,Kardex.Cd_Produto
              ,Kardex.Dt_Movimento
              ,Kardex.Cd_TipoKardex
      
      DROP TABLE #EstoqueAlterar
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao incluir estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   
   -- FIM Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque
   -- **************************************************************************************************************************
   
   -- **************************************************************************************************************************
   -- INICIO Calculo do estoque e do custo médio
   BEGIN TRY
      BEGIN
         DECLARE Db_Cursor02 CURSOR FOR
                 SELECT   Dt_Movimento,
                          Qt_Entradas,
                          Vl_CustoMedioEntrada,
                          Qt_Saidas
                 FROM     Estoque
                 WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                          And Estoque.Cd_Produto = @Cd_Produto
                          And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                          And Dt_Movimento >= @Dt_Inicio
                 ORDER BY Estoque.Dt_Movimento
      
         OPEN Db_Cursor02
          
         SET @Qt_EstoqueInicialCalculado = 0
         SET @Vl_CustoMedioInicialCalculado = 0
         SET @Qt_EstoqueFinalCalculado = 0
         SET @Vl_CustoMedioFinalCalculado = 0
      
          If Exists(SELECT TOP 1 
                             Estoque.Qt_EstoqueFinal
                    FROM     Estoque
                    WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                             And Estoque.Cd_Produto = @Cd_Produto
                             And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                             And Dt_Movimento < @Dt_Inicio
                    ORDER BY Dt_Movimento Desc)
                    SET @Qt_EstoqueFinalCalculado = (SELECT TOP 1 
                                                              Estoque.Qt_EstoqueFinal
                                                     FROM     Estoque
                                                     WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                              And Estoque.Cd_Produto = @Cd_Produto
                                                              And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                                              And Dt_Movimento < @Dt_Inicio
                                                     ORDER BY Dt_Movimento Desc) 
         
         If Exists(SELECT TOP 1 
                            Estoque.Vl_CustoMedioFinal
                   FROM     Estoque
                   WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                            And Estoque.Cd_Produto = @Cd_Produto
                            And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                            And Dt_Movimento < @Dt_Inicio
                   ORDER BY Dt_Movimento Desc)
                   SET @Vl_CustoMedioFinalCalculado = (SELECT TOP 1 
                                                                Estoque.Vl_CustoMedioFinal
                                                       FROM     Estoque
                                                       WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                                And Estoque.Cd_Produto = @Cd_Produto
                                                                And Estoque.Cd_TipoKardex = @Cd_TipoKardex
                                                                And Dt_Movimento < @Dt_Inicio
                                                       ORDER BY Dt_Movimento Desc) 
         
         FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas
              WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
                  BEGIN
                      SET @Qt_EstoqueInicialCalculado    = @Qt_EstoqueFinalCalculado
                      SET @Vl_CustoMedioInicialCalculado = @Vl_CustoMedioFinalCalculado
                      SET @Qt_EstoqueFinalCalculado      = @Qt_EstoqueInicialCalculado + @Qt_Entradas - @Qt_Saidas
                      
                      IF @Qt_EstoqueFinalCalculado > 0
                          If @Qt_Entradas > 0
                             BEGIN
                                 SET @Vl_CustoMedioFinalCalculado = Convert(Money,((@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) + (@Qt_Entradas * @Vl_CustoMedioEntrada)) /  (@Qt_EstoqueInicialCalculado + @Qt_Entradas))
                                 IF @Qt_EstoqueInicialCalculado < 0 Or (@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) < 0
                                    BEGIN
                                       SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada --@Vl_CustoMedioEntrada
                                    End
                             End
                          Else
                              SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioInicialCalculado
                      Else
                       If @Qt_Entradas > 0
                          SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada
                      
                      UPDATE Estoque
                      SET    Qt_EstoqueInicial = @Qt_EstoqueInicialCalculado,
                             Vl_CustoMedioInicial = @Vl_CustoMedioInicialCalculado,
                             Qt_EstoqueFinal = @Qt_EstoqueFinalCalculado,
                             Vl_CustoMedioFinal = @Vl_CustoMedioFinalCalculado,
                             Ic_Sincronizado = 0
                      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                             And Cd_Produto = @Cd_Produto
                             And Dt_Movimento = @Dt_Movimento
                             And Cd_TipoKardex = @Cd_TipoKardex
                             And (Qt_EstoqueFinal <> @Qt_EstoqueFinalCalculado
                                  Or Vl_CustoMedioFinal <> @Vl_CustoMedioFinalCalculado
                                  Or Qt_EstoqueInicial <> @Qt_EstoqueInicialCalculado
                                  Or Vl_CustoMedioInicial <> @Vl_CustoMedioInicialCalculado)
             
                      FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas
                  END
       
         CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.
         DEALLOCATE Db_Cursor02
      END   
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao calcular o estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   -- FIM Calculo do estoque e do custo médio
   -- **************************************************************************************************************************
   
   -- **************************************************************************************************************************
   -- INICIO Atualização do custo médio e do último custo no cadastro do produto
   BEGIN TRY
      Create Table #Custo(Cd_Produto int NOT NULL,
                          Vl_CustoMedio Money NOT NULL,
                          Vl_UltimoCusto Money NOT NULL)
      
      INSERT INTO #Custo
      SELECT InsumoProducao.Cd_Produto,
             InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1
                                                           Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal
                                                                Else Estoque.Vl_CustoMedioInicial
                                                           End
                                                  FROM     Estoque
                                                  WHERE    Estoque.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria
                                                           And Estoque.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo
                                                           And Estoque.Cd_TipoKardex = 1
                                                  ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,
              InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1
                                                           Kardex.Vl_Unitario
                                                  FROM     Kardex
                                                  WHERE    Kardex.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria
                                                           And Kardex.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo
                                                           And Kardex.Cd_TipoKardex = 1
                                                           And Kardex.Cd_TipoMovimentoKardex = 10
                                                  ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto
      FROM   InsumoProducao
      WHERE  InsumoProducao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	         And InsumoProducao.Cd_Produto = @Cd_Produto
      
      INSERT INTO #Custo
      SELECT Produto.Cd_Produto,
              IsNull((SELECT   TOP 1
                               Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal
                                    Else Estoque.Vl_CustoMedioInicial
                               End
                      FROM     Estoque
                      WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                               And Estoque.Cd_Produto = Produto.Cd_Produto
                               And Estoque.Cd_TipoKardex = 1
                      ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,
              IsNull((SELECT   TOP 1
                               Kardex.Vl_Unitario
                      FROM     Kardex
                      WHERE    Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                               And Kardex.Cd_Produto = Produto.Cd_Produto
                               And Kardex.Cd_TipoKardex = 1
                               And Kardex.Cd_TipoMovimentoKardex = 10
                      ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto
      FROM   Produto
      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	         And Produto.Cd_Produto = @Cd_Produto
      
      SELECT Cd_Produto,
             (SELECT   Sum(#Custo.Vl_CustoMedio) 
              FROM     #Custo
              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_CustoMedio,
             (SELECT   Sum(#Custo.Vl_UltimoCusto) 
              FROM     #Custo
              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_UltimoCusto,
             (SELECT   TOP 1 Qt_EstoqueFinal
              FROM     Estoque
              WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria
                       And Estoque.Cd_Produto = Produto.Cd_Produto
                       And Estoque.Cd_TipoKardex = 1
              ORDER BY Dt_Movimento Desc) As Qt_Estoque
      INTO   #CustoSomado
      FROM   Produto
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
	         And Cd_Produto = @Cd_Produto
      
      UPDATE Produto
      SET    Vl_CustoMedio  =  #CustoSomado.Vl_CustoMedio,
             Vl_UltimoCusto = #CustoSomado.Vl_UltimoCusto,
             Qt_Estoque     = #CustoSomado.Qt_Estoque
      FROM   Produto
             INNER JOIN #CustoSomado ON #CustoSomado.Cd_Produto = Produto.Cd_Produto
      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And (IsNull(Produto.Vl_CustoMedio,0) <>  #CustoSomado.Vl_CustoMedio
                  Or IsNull(Produto.Vl_UltimoCusto,0) <> #CustoSomado.Vl_UltimoCusto
                  Or IsNull(Produto.Qt_Estoque,0) <> #CustoSomado.Qt_Estoque)
      
      DROP TABLE #Custo
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao calcular do custo médio (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   -- FIM Atualização do custo médio e do último custo no cadastro do produto
   -- **************************************************************************************************************************
   
   --Define o retorno, quantidade em estoque
   SELECT @Qt_Estoque = Qt_Estoque
   FROM   Produto
   WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
          And Cd_Produto = @Cd_Produto

   --COMMIT
   SET @Ds_Erro = ''
   SET @No_Retorno = 0
   GOTO FIM
ERROS:
   --ROLLBACK
   SET @No_Retorno = 1

FIM:
GO
-- pLmc_CalcularEstoqueSistemaTubulacao: script 1644 part 1
CREATE PROCEDURE pLmc_CalcularEstoqueSistemaTubulacao
   @Cd_PessoaUsuaria As integer,
   @Dt_Inicio As Date,
   @Fl_CalcFecDiario As int,
   @Dt_FechamentoDiario As date,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
BEGIN
   --1) Declara as variaveis
   DECLARE @Dt_Estoque As Date
   DECLARE @Qt_EstoqueAnt As Decimal(18,3)
   DECLARE @Cd_SisTubulacao As integer
   DECLARE @Dt_EstoqueNulo As Date
   DECLARE @Cd_SisTubulacaoNulo as Integer
   DECLARE @Qt_EstoqueAntNulo As Decimal(18,3)
   DECLARE @Dt_Referencia As Date
   
   --2) Salva as descarga na tabela temporária #Descarga
   BEGIN TRY
      SELECT   Descarga.Cd_ProdutoDescarga,
               NotaEntrada.Dt_Entrega,
               Descarga.Cd_SisTubulacao,
               Sum(Descarga.Qt_UnidadeDescarga) As SomaDeQt_Unidade
      INTO     #Descarga
      FROM     Descarga
               INNER JOIN NotaEntrada On Descarga.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria
                          And Descarga.No_Entrada = NotaEntrada.No_Entrada
               INNER JOIN Tanque On Descarga.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria
                          And Descarga.No_Tanque = Tanque.No_Tanque
      WHERE    Descarga.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And NotaEntrada.Dt_Entrega >= @Dt_Inicio
      GROUP BY Descarga.Cd_ProdutoDescarga,
               NotaEntrada.Dt_Entrega,
               Descarga.Cd_SisTubulacao
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter as descargas (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH        
   
   --3) Salva as Sobras na tabela temporária #Sobras
   BEGIN TRY
      SELECT   Kardex.Cd_Produto,
               Kardex.Dt_Movimento, 
               Kardex.Cd_SisTubulacao,
               Sum(Kardex.Qt_Unidade) As SomaDeQt_Unidade
      INTO     #Sobras
      FROM     Kardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Kardex.Dt_Movimento >= @Dt_Inicio
               And Kardex.Cd_TipoMovimentoKardex = 11
      GROUP BY Kardex.Cd_Produto,
               Kardex.Dt_Movimento, 
               Kardex.Cd_SisTubulacao
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter as sobras (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH        
   
   --4) Salva as Perdas na tabela temporária #Perdas
   BEGIN TRY
      SELECT   Kardex.Cd_Produto,
               Kardex.Dt_Movimento, 
               Kardex.Cd_SisTubulacao,
               Sum(Kardex.Qt_Unidade) As SomaDeQt_Unidade
      INTO     #Perdas
      FROM     Kardex
      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Kardex.Dt_Movimento >= @Dt_Inicio
               And Kardex.Cd_TipoMovimentoKardex IN(21,25)
      GROUP BY Kardex.Cd_Produto,
               Kardex.Dt_Movimento, 
               Kardex.Cd_SisTubulacao
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter as perdas (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH        
   
   --5) Salva as Vendas na tabela temporária #Venda2
   BEGIN TRY
      SELECT   Abastecimento.Cd_Produto As Cd_Produto,
               CONVERT(Date,Abastecimento.Dt_Termino) As Dt_Termino,
               Abastecimento.Cd_SisTubulacao,
               Sum(Abastecimento.Qt_Litros) As Qt_Litros
      INTO     #Venda2
      FROM     Abastecimento
      WHERE    Abastecimento.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And Convert(Date,Abastecimento.Dt_Termino) >= @Dt_Inicio
               And Abastecimento.Ic_Afericao = 0
               And Abastecimento.Qt_Litros > 0
      GROUP BY Abastecimento.Cd_Produto,
               CONVERT(Date,Abastecimento.Dt_Termino),
               Abastecimento.Cd_SisTubulacao
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter as vendas (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH        
   
   --6) Salva em tabela temporária #TodoMovimento, todos os registros que tenha descarga, sobra, perda ou venda
   BEGIN TRY
      --6.1) Cria a tabela temporária #TodoMovimento
      CREATE Table #TodoMovimento (Cd_Produto int,
                                   Dt_Estoque date,
                                   Cd_SisTubulacao tinyint)
      
      --6.2) Insere os dias em que houve 'descarga' na tabela temporária #TodoMovimento
      INSERT INTO #TodoMovimento
      SELECT   Cd_ProdutoDescarga As Cd_Produto,
               Dt_Entrega As Dt_Estoque,
               Cd_SisTubulacao
      FROM     #Descarga
      
      --6.3) Insere os dias em que houve 'sobras' na tabela temporária #TodoMovimento
      INSERT INTO #TodoMovimento
      SELECT   Cd_Produto,
               Dt_Movimento As Dt_Estoque, 
               Cd_SisTubulacao
      FROM     #Sobras
      
      --6.4) Insere os dias em que houve 'perdas' na tabela temporária #TodoMovimento
      INSERT INTO #TodoMovimento
      SELECT   Cd_Produto,
               Dt_Movimento, 
               Cd_SisTubulacao
      FROM     #Perdas
      
      --6.5) Insere os dias em que houve 'venda' na tabela temporária #TodoMovimento
      INSERT INTO #TodoMovimento
      SELECT   Cd_Produto,
               Dt_Termino,
               Cd_SisTubulacao
      FROM     #Venda2
      
      --6.6) Define data de inicio do lanço
      Set @Dt_Referencia = @Dt_Inicio
      
      --6.7 Faz um lanço, passado por cada dia entre a data de inicio até o dia atual
      --    insere para cada um desse dia, um registro para cada sistema de tubulação
      --    na tabela temporária 'TodoMovimento'
      WHILE (@Dt_Referencia <= Convert(date,getdate()))
         BEGIN 
            INSERT INTO #TodoMovimento
            SELECT   SisTubulacao.Cd_Produto,
                     @Dt_Referencia,
                     SisTubulacao.Cd_SisTubulacao
            FROM     SisTubulacao
            WHERE    SisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                     And Ic_Ativo <> 0
            
            Set @Dt_Referencia = DateAdd(day,1,@Dt_Referencia)
         END
      
      --6.8) Insere todos os dias que estão data tabela temporária 'TodoMovimento' na tabela 'Data'
      SELECT   Distinct
               Dt_Estoque
      INTO     #Data
      FROM     #TodoMovimento
      
      --6.9 Insere os registro na tabela 'SistemaComMovimento', eliminado duplicidades, lendo a tabela 'TodoMovimento'
      SELECT   Distinct
               Cd_Produto,
               Cd_SisTubulacao
      INTO     #SistemaComMovimento
      FROM     #TodoMovimento
      
      --6.10) Faz um cartesiano, insere na tabela 'DiaESistemaComMovimento', um registro para cada combinação de sistema de tubulação + data
      SELECT   Distinct
               #Data.Dt_Estoque,
               #SistemaComMovimento.Cd_Produto,
               #SistemaComMovimento.Cd_SisTubulacao
      INTO     #DiaESistemaComMovimento
      FROM     #Data,#SistemaComMovimento
      ORDER BY #Data.Dt_Estoque

   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter as datas de movimento (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH        

   --7) Insere na tabela temporária, 'EstoqueCalculado', os novos valores, essa tabela será utilizada
   --   posteriormente para atualizar a tabela 'EstoqueSisTubulacao'
   BEGIN TRY
      SELECT   @Cd_PessoaUsuaria As Cd_PessoaUsuaria,
               #DiaESistemaComMovimento.Dt_Estoque,
               #DiaESistemaComMovimento.Cd_SisTubulacao,
               #DiaESistemaComMovimento.Cd_Produto,
               (SELECT Sum(Qt_Estoque)
                FROM   EstoqueLMC
                WHERE  EstoqueLMC.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                       And EstoqueLMC.Dt_Lmc = DATEADD(day,-1,#DiaESistemaComMovimento.Dt_Estoque)
                       And EstoqueLMC.Cd_Produto = #DiaESistemaComMovimento.Cd_Produto
                       And EstoqueLMC.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao) As Qt_EstoqueAnt,
               IsNull(#Descarga.SomaDeQt_Unidade,0) As Qt_Entradas,
               IsNull(#Sobras.SomaDeQt_Unidade,0) As Qt_Sobras,
               IsNull(#Venda2.Qt_Litros,0) As Qt_Saidas,
               IsNull(#Perdas.SomaDeQt_Unidade,0) As Qt_Perdas,
               (SELECT Sum(Qt_Estoque)
                FROM   EstoqueLMC
                WHERE  EstoqueLMC.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                       And EstoqueLMC.Dt_Lmc = #DiaESistemaComMovimento.Dt_Estoque
                       And EstoqueLMC.Cd_Produto = #DiaESistemaComMovimento.Cd_Produto
                       And EstoqueLMC.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao)  As Qt_Estoque
      INTO     #EstoqueCalculado
      FROM     #DiaESistemaComMovimento
               LEFT JOIN #Descarga ON #Descarga.Dt_Entrega = #DiaESistemaComMovimento.Dt_Estoque
                         And #Descarga.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao
                         And #Descarga.Cd_ProdutoDescarga = #DiaESistemaComMovimento.Cd_Produto
               LEFT JOIN #Sobras ON #Sobras.Dt_Movimento = #DiaESistemaComMovimento.Dt_Estoque
                         And #Sobras.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao
                         And #Sobras.Cd_Produto = #DiaESistemaComMovimento.Cd_Produto
               LEFT JOIN #Venda2 ON #Venda2.Dt_Termino = #DiaESistemaComMovimento.Dt_Estoque
                         And #Venda2.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao
                         And #Venda2.Cd_Produto = #DiaESistemaComMovimento.Cd_Produto
               LEFT JOIN #Perdas ON #Perdas.Dt_Movimento = #DiaESistemaComMovimento.Dt_Estoque
                         And #Perdas.Cd_SisTubulacao = #DiaESistemaComMovimento.Cd_SisTubulacao
                         And #Perdas.Cd_Produto = #DiaESistemaComMovimento.Cd_Produto
      WHERE    (NOT #DiaESistemaComMovimento.Cd_SisTubulacao IS NULL)
      ORDER BY #DiaESistemaComMovimento.Dt_Estoque,
               #DiaESistemaComMovimento.Cd_SisTubulacao
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao obter inserir estoque na tabela temporária EstoqueCalculado (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH
   
   --8) Atualiza o 'EstoqueSisTubulação', se o registro correspondente for diferente na tabela '#EstoqueCalculado'
   BEGIN TRY
      UPDATE EstoqueSisTubulacao
      SET    Qt_EstoqueAnt = #EstoqueCalculado.Qt_EstoqueAnt,
             Qt_Entradas   = #EstoqueCalculado.Qt_Entradas,
             Qt_Sobras     = #EstoqueCalculado.Qt_Sobras,
             Qt_Saidas     = #EstoqueCalculado.Qt_Saidas,
             Qt_Perdas     = #EstoqueCalculado.Qt_Perdas,
             Qt_Estoque    = #EstoqueCalculado.Qt_Estoque
      FROM   #EstoqueCalculado
             INNER JOIN EstoqueSisTubulacao ON EstoqueSisTubulacao.Cd_PessoaUsuaria = #EstoqueCalculado.Cd_PessoaUsuaria
                        And EstoqueSisTubulacao.Dt_Estoque = #EstoqueCalculado.Dt_Estoque
                        And EstoqueSisTubulacao.Cd_SisTubulacao = #EstoqueCalculado.Cd_SisTubulacao
      WHERE  Abs(IsNull(#EstoqueCalculado.Qt_EstoqueAnt,0) - IsNull(EstoqueSisTubulacao.Qt_EstoqueAnt,0)) > 0.001
             Or Abs(IsNull(#EstoqueCalculado.Qt_Entradas,0) - IsNull(EstoqueSisTubulacao.Qt_Entradas,0)) > 0.001
             Or Abs(IsNull(#EstoqueCalculado.Qt_Sobras,0) - IsNull(EstoqueSisTubulacao.Qt_Sobras,0)) > 0.001
             Or Abs(IsNull(#EstoqueCalculado.Qt_Saidas,0) - IsNull(EstoqueSisTubulacao.Qt_Saidas,0)) > 0.001
             Or Abs(IsNull(#EstoqueCalculado.Qt_Perdas,0) - IsNull(EstoqueSisTubulacao.Qt_Perdas,0)) > 0.001
             Or Abs(IsNull(#EstoqueCalculado.Qt_Estoque,0) - IsNull(EstoqueSisTubulacao.Qt_Estoque,0)) > 0.001
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao atualizar EstoqueSisTubulacao com base na tabela EstoqueCalculado (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH

   --9) Verifica e exclui os registros que existem na tabela 'EstoqueSisTubulacao', mas que não foram geradas na tabela #EstoqueCalculado
   BEGIN TRY
      DELETE EstoqueSisTubulacao
      FROM   EstoqueSisTubulacao
             LEFT JOIN  #EstoqueCalculado ON #EstoqueCalculado.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria
                        And #EstoqueCalculado.Dt_Estoque = EstoqueSisTubulacao.Dt_Estoque
                        And #EstoqueCalculado.Cd_SisTubulacao = EstoqueSisTubulacao.Cd_SisTubulacao
      WHERE  EstoqueSisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And EstoqueSisTubulacao.Dt_Estoque >= @Dt_Inicio
             And  #EstoqueCalculado.Dt_Estoque IS NULL
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao excluir EstoqueSisTubulacao com base na tabela EstoqueCalculado (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH

   --10) Insere na tabela 'EstoqueSisTubulacao', caso exista na tabela '#EstoqueCalculado' e não exista na tabela 'EstoqueSisTubulacao'
   BEGIN TRY
      INSERT INTO EstoqueSisTubulacao (Cd_PessoaUsuaria,Dt_Estoque,Cd_SisTubulacao,Cd_Produto,Qt_EstoqueAnt,Qt_Entradas,Qt_Sobras,Qt_Saidas,Qt_Perdas,Qt_Estoque)
      SELECT #EstoqueCalculado.Cd_PessoaUsuaria,
             #EstoqueCalculado.Dt_Estoque,
             #EstoqueCalculado.Cd_SisTubulacao,
             #EstoqueCalculado.Cd_Produto,
             #EstoqueCalculado.Qt_EstoqueAnt,
             #EstoqueCalculado.Qt_Entradas,
             #EstoqueCalculado.Qt_Sobras,
             #EstoqueCalculado.Qt_Saidas,
             #EstoqueCalculado.Qt_Perdas,
             #EstoqueCalculado.Qt_Estoque
      FROM   #EstoqueCalculado
             LEFT JOIN  EstoqueSisTubulacao ON EstoqueSisTubulacao.Cd_PessoaUsuaria = #EstoqueCalculado.Cd_PessoaUsuaria
                           And EstoqueSisTubulacao.Dt_Estoque = #EstoqueCalculado.Dt_Estoque
                           And EstoqueSisTubulacao.Cd_SisTubulacao = #EstoqueCalculado.Cd_SisTubulacao
      WHERE  EstoqueSisTubulacao.Dt_Estoque IS NULL
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao incluir EstoqueSisTubulacao com base na tabela EstoqueCalculado (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH

   --11) Corrige um erro, Atualiza os registros que estão com Estoque Nulo
   BEGIN TRY
      --11.1) Obterm os registro que estão com Estoque Nulo
      DECLARE Db_CursorNulo CURSOR FOR
      SELECT   EstoqueSisTubulacao.Dt_Estoque,
               EstoqueSisTubulacao.Cd_SisTubulacao
      FROM     EstoqueSisTubulacao
      WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And (Qt_Estoque Is Null
                    Or (Qt_EstoqueAnt Is Null And EstoqueSisTubulacao.Dt_Estoque >= @Dt_Inicio))
      ORDER BY EstoqueSisTubulacao.Dt_Estoque,
               EstoqueSisTubulacao.Cd_SisTubulacao
      
      OPEN Db_CursorNulo
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao preparar os registros para atualização do estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH    
   
   --11.2) Varre todoss registro que estão com Estoque Nulo
   FETCH NEXT FROM Db_CursorNulo INTO @Dt_EstoqueNulo, @Cd_SisTubulacaoNulo
   WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
      BEGIN
         BEGIN TRY
            --11.2.1) Obterm o último estoque, com base no registro anterior
            SET @Qt_EstoqueAntNulo = IsNull((SELECT   TOP 1 Qt_Estoque
                                             FROM     EstoqueSisTubulacao
                                             WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                      And EstoqueSisTubulacao.Cd_SisTubulacao = @Cd_SisTubulacaoNulo
                                                      And EstoqueSisTubulacao.Dt_Estoque < @Dt_EstoqueNulo
                                             ORDER BY Dt_Estoque Desc),0)
            
            --11.2.2) Atualiza o registro que está com estoque nulo
            UPDATE   EstoqueSisTubulacao
            SET      Qt_EstoqueAnt = @Qt_EstoqueAntNulo,
                     Qt_Estoque = @Qt_EstoqueAntNulo + Qt_Entradas + Qt_Sobras - Qt_Saidas - Qt_Perdas
            WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                     And EstoqueSisTubulacao.Cd_SisTubulacao = @Cd_SisTubulacaoNulo
                     And EstoqueSisTubulacao.Dt_Estoque = @Dt_EstoqueNulo
            
             FETCH NEXT FROM Db_CursorNulo INTO @Dt_EstoqueNulo, @Cd_SisTubulacaoNulo
         END TRY
         BEGIN CATCH
            SET @Ds_Erro = 'Erro na atualização do estoque (' + ERROR_MESSAGE() + ')'
            GOTO Erros
         END CATCH    
      END

   BEGIN TRY
      --12) Atualiza o estoque, caso não seja igual ao cálculo      
      Update EstoqueSisTubulacao
      Set    Qt_Estoque = Qt_EstoqueAnt + Qt_Entradas + Qt_Sobras - Qt_Saidas - Qt_Perdas
      WHERE  EstoqueSisTubulacao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And EstoqueSisTubulacao.Dt_Estoque >= @Dt_Inicio
             And Qt_Estoque <> (Qt_EstoqueAnt + Qt_Entradas + Qt_Sobras - Qt_Saidas - Qt_Perdas)
         
      --13) Atualiza os registro, setando que foi feito fechamento diário, case sejam anteriores a data de fechamento diário
      If @Fl_CalcFecDiario = 1
         BEGIN
            UPDATE   EstoqueSisTubulacao
            SET      Fl_CalcFecDiario = 1
            WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                     And Dt_Estoque <= @Dt_FechamentoDiario
                     And Fl_CalcFecDiario = 0
         END
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro na atualização final do estoque (' + ERROR_MESSAGE() + ')'
      GOTO Erros
   END CATCH    
   
   SET @Ds_Erro = ''
   SET @No_Retorno = 0
   GOTO fim

Erros:
   SET @No_Retorno = 1
Fim:
   IF OBJECT_ID('tempdb..#DiaESistemaComMovimento') IS NOT NULL DROP TABLE #DiaESistemaComMovimento
   IF OBJECT_ID('tempdb..#Descarga') IS NOT NULL DROP TABLE #Descarga
   IF OBJECT_ID('tempdb..#Sobras') IS NOT NULL DROP TABLE #Sobras
   IF OBJECT_ID('tempdb..#Venda2') IS NOT NULL DROP TABLE #Venda2
   IF OBJECT_ID('tempdb..#Perdas') IS NOT NULL DROP TABLE #Perdas
   IF OBJECT_ID('tempdb..#Todomovimento') IS NOT NULL DROP TABLE #Todomovimento
   IF OBJECT_ID('tempdb..#Data') IS NOT NULL DROP TABLE #Data
   IF OBJECT_ID('tempdb..#SistemaComMovimento') IS NOT NULL DROP TABLE #SistemaComMovimento
   IF OBJECT_ID('tempdb..#EstoqueCalculado') IS NOT NULL DROP TABLE #EstoqueCalculado

   IF CURSOR_STATUS('global','Db_CursorNulo') >= 0 OR CURSOR_STATUS('local','Db_CursorNulo') >= 0
      CLOSE Db_CursorNulo --FECHA E LIMPA O CURSOR.
   IF CURSOR_STATUS('global','Db_CursorNulo') >= -1 OR CURSOR_STATUS('local','Db_CursorNulo') >= -1
      DEALLOCATE Db_CursorNulo
END
GO
-- ExtratoEletronicoCartaoEDI_Processar: script 1664 part 1
CREATE PROCEDURE ExtratoEletronicoCartaoEDI_Processar
   @Cd_PessoaUsuaria As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS 
   DECLARE @No_LanCcBancaria integer
   DECLARE @Cd_AdministradoraCartaoEDI integer
   DECLARE @Nm_AdministradoraCartaoEDI Varchar(50)
   DECLARE @Cd_BandeiraCartaoEDI integer
   DECLARE @Nm_BandeiraCartaoEDI Varchar(50)
   DECLARE @No_Banco int
   DECLARE @No_Agencia int
   DECLARE @No_Conta bigint
   DECLARE @Dt_Credito datetime
   DECLARE @Vl_Liquido money
   DECLARE @Qt_ConBan int
   DECLARE @Qt_ExtratoSemParametro as int
   DECLARE @Id_ResumoEletronicoCartaoEDI As integer
   DECLARE @No_ResumoDeVenda As Integer
   DECLARE @Vl_Recebido As Money
   DECLARE @Vl_Desconto As Money
   DECLARE @Vl_Ajuste As Money
   DECLARE @Vl_JurosAntecipacao As Money  
   DECLARE @Id_ResumoEletronicoCartaoEDIRecebido int 
    
    BEGIN TRANSACTION
    
    --Obtem todas as contas que terão lançamentos, isso é importante para que no final dos lançamentos o sistema
    --atualize o saldo
    BEGIN TRY
        DECLARE DbCursorContas CURSOR FOR
                SELECT   ResumoEletronicoCartaoEDI.No_Banco,
                         ResumoEletronicoCartaoEDI.No_Agencia,
                         ResumoEletronicoCartaoEDI.No_Conta
                FROM     ResumoEletronicoCartaoEDI
                         INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                         INNER JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                         LEFT  JOIN AjusteEDI ON AjusteEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                               And AjusteEDI.Id_ResumoEletronicoCartaoEDI = ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
                WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3,5)
                         And ResumoEletronicoCartaoEDI.No_LanCcBancaria IS NULL
                         And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                         And IsNull(BandeiraCartaoEDI.Cd_BandeiraCartaoEDI,0) <> 0
                         And AjusteEDI.Id_AjusteEDI IS NULL
                GROUP BY ResumoEletronicoCartaoEDI.No_Banco,
                         ResumoEletronicoCartaoEDI.No_Agencia,
                         ResumoEletronicoCartaoEDI.No_Conta
                OPEN DbCursorContas
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter as contas que deverão atualizar saldo(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --Obtem todos os lançamentos, agrupando por administradora, bandeira, conta banco e data do crédito
    BEGIN TRY
        DECLARE DbCursorLancamentos CURSOR FOR
                SELECT   0 As Id_ResumoEletronicoCartaoEDI,  -- Como é uma soma, ele traz zero no Id do Resumo
                      ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
                         AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,
                         ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,
                         BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,
                         ResumoEletronicoCartaoEDI.No_Banco,
                         ResumoEletronicoCartaoEDI.No_Agencia,
                         ResumoEletronicoCartaoEDI.No_Conta,
                         ResumoEletronicoCartaoEDI.Dt_Credito,
                         Sum(ResumoEletronicoCartaoEDI.Vl_Liquido) As Vl_Liquido,
                         Case When BandeiraCartaoEDI.Nm_BandeiraCartaoEDI = 'OUTRAS' Then ResumoEletronicoCartaoEDI.No_ResumoDeVenda Else 0 End As No_ResumoDeVenda
                FROM     ResumoEletronicoCartaoEDI
                         INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                         INNER JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                         LEFT  JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
						            And ContratoEDI.Cd_AdministradoraCartaoEDI = AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI
                                    And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoEDI.Cd_BandeiraCartaoEDI
                         LEFT  JOIN AjusteEDI ON AjusteEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                                    And AjusteEDI.Id_ResumoEletronicoCartaoEDI = ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
                WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3,5)
                         And ResumoEletronicoCartaoEDI.No_LanCcBancaria IS NULL
                         And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                         And IsNull(BandeiraCartaoEDI.Cd_BandeiraCartaoEDI,0) <> 0
                         And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI
                              Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)
                         And AjusteEDI.Id_AjusteEDI IS NULL
                GROUP BY ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
                         AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,
                         ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,
                         BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,
                         ResumoEletronicoCartaoEDI.No_Banco,
                         ResumoEletronicoCartaoEDI.No_Agencia,
                         ResumoEletronicoCartaoEDI.No_Conta,
                         ResumoEletronicoCartaoEDI.Dt_Credito,
                      -- Coloquei isso no groupbox, para separar um valor debitado (aluguel de pos, etc)
                      -- em um lançamento separado do crédito do cartão, se não existisse isso, iria somar, por exemplo
                      -- se houve um débito de -50,00 e uma pagamento de venda no valor de 1.000,00, se não existia esse
                      -- 'case' abaixo, o valor apareceria somado 950,00. O ideal é que saiam 2 lançamentos para que
                      -- fique claro para o usuário que houve um desconto                         
                         Case When BandeiraCartaoEDI.Nm_BandeiraCartaoEDI = 'OUTRAS' Then ResumoEletronicoCartaoEDI.No_ResumoDeVenda
                              Else 0
                         End
                UNION ALL
                SELECT   ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,
                      ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
                         AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,
                         ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,
                         IsNull(BandeiraCartaoEDI.Nm_BandeiraCartaoEDI, '') + ' (' + Upper(AjusteEDI.Ds_TipoAjusteEDI) + ')' As Nm_BandeiraCartaoEDI,
                         ResumoEletronicoCartaoEDI.No_Banco,
                         ResumoEletronicoCartaoEDI.No_Agencia,
                         ResumoEletronicoCartaoEDI.No_Conta,
                         ResumoEletronicoCartaoEDI.Dt_Credito,
                         ResumoEletronicoCartaoEDI.Vl_Liquido,
                         0 As No_ResumoDeVenda
                FROM     ResumoEletronicoCartaoEDI
                         INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                         LEFT  JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                         LEFT  JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
						            And ContratoEDI.Cd_AdministradoraCartaoEDI = AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI
                                    And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoEDI.Cd_BandeiraCartaoEDI
                         INNER JOIN AjusteEDI ON AjusteEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                                    And AjusteEDI.Id_ResumoEletronicoCartaoEDI = ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
                WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (5)
                         And ResumoEletronicoCartaoEDI.No_LanCcBancaria IS NULL
                         And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                         And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI
                              Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)
                ORDER BY Dt_Credito,
                         Nm_AdministradoraCartaoEDI,
                         Nm_BandeiraCartaoEDI
                OPEN DbCursorLancamentos
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter lançamentos agrupado por: administradora, bandeira, conta banco e data do crédito(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --Varre todos os registros encontrados carregados no cursor, relação dos créditos por: administradora, bandeira, conta banco e data de crédito
    FETCH NEXT FROM DbCursorLancamentos INTO @Id_ResumoEletronicoCartaoEDI, @Cd_AdministradoraCartaoEDI, @Nm_AdministradoraCartaoEDI, @Cd_BandeiraCartaoEDI, @Nm_BandeiraCartaoEDI, @No_Banco, @No_Agencia, @No_Conta, @Dt_Credito, @Vl_Liquido, @No_ResumoDeVenda
        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
            BEGIN
                --Verifica se a conta onde será feito o lançamento, existe na tabeerla ConBan
                SET @Qt_ConBan = (SELECT Count(*)
                                  FROM   ConBan
                                  WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                         And Cd_Banco     = @No_Banco
                                         And Cd_Agencia   = @No_Agencia
                                         And Cd_Conta     = @No_Conta)
                BEGIN TRY
                    IF @Qt_ConBan = 0
                        BEGIN
                           SET @Ds_Erro = 'Conta bancária de crédito não foi cadastrada, banco:' + Convert(Varchar,@No_Banco) + ', agencia:' + Convert(Varchar,@No_Agencia) + ', conta:' + Convert(Varchar,@No_Conta) + '.'
                           GOTO Erros
                        END
                END TRY
                BEGIN CATCH
                    CLOSE DbCursorLancamentos;
                    DEALLOCATE DbCursorLancamentos;
                END CATCH
                
                --Obtem o número do lançamento bancário que será inserido
                BEGIN TRY
                    SET @No_LanCcBancaria = (SELECT Convert(integer, Convert(Varchar,No_Sequencial) + Convert(Varchar,Parametro.No_BD))
                                             FROM   SequenciadorGeral, Parametro
                                             WHERE  Nm_Atributo = 'No_LanCcBancaria')
                    If @No_LanCcBancaria IS NULL 
                    BEGIN
                       SET @Ds_Erro = 'Numero do lançamento bancário não pode ser nulo'
                       GOTO Erros
                    END
                    
                    UPDATE SequenciadorGeral
                    SET    No_Sequencial = No_Sequencial + 1
                    WHERE  Nm_Atributo = 'No_LanCcBancaria'
                    
                END TRY
                BEGIN CATCH
                    CLOSE DbCursorLancamentos 
                    DEALLOCATE DbCursorLancamentos
                    SET @Ds_Erro = 'Ocorreu um erro ao obter o número do lançamento bancário em sequenciador geral(' + ERROR_MESSAGE() + ')'
                    GOTO Erros
                END CATCH
                
                --Insere o lançamento bancário
                BEGIN TRY
                    INSERT INTO  LanCcBancaria
                                (Cd_PessoaUsuaria
                                ,No_LanCcBancaria
                                ,Cd_Banco
                                ,Cd_Agencia
                                ,Cd_Conta
                                ,Cd_TipoLanCCBancaria
                                ,Ic_Conciliado
                                ,Dt_LanRealizado
                                ,Dt_LanPrevisto
                                ,Vl_Saldo
                                ,Vl_Lancamento
                                ,Id_Lancamento
                                ,Ds_Historico
                                ,Nm_Favorecido
                                ,Ic_LancamentoFeitoPeloSistema)
                            VALUES
                                (@Cd_PessoaUsuaria --Cd_PessoaUsuaria
                                ,@No_LanCcBancaria --No_LanCcBancaria
                                ,@No_Banco         --Cd_Banco
                                ,@No_Agencia       --Cd_Agencia
                                ,@No_Conta         --Cd_Conta
                                ,97                --Cd_TipoLanCCBancaria
                                ,0                 --Ic_Conciliado
                                ,NULL              --Dt_LanRealizado
                                ,@Dt_Credito       --Dt_LanPrevisto
                                ,0                 --Vl_Saldo
                                ,@Vl_Liquido       --Vl_Lancamento
                                ,''                --Id_Lancamento
                                ,Substring('EE.' + @Nm_AdministradoraCartaoEDI + ' - ' + @Nm_BandeiraCartaoEDI,1,200) --Ds_Historico
                                ,''                --Nm_Favorecido
                                ,1)                --Ic_LancamentoFeitoPeloSistema
                    
                    UPDATE   ResumoEletronicoCartaoEDI
                    SET      No_LanCcBancaria = @No_LanCcBancaria
                    FROM     ResumoEletronicoCartaoEDI
                    WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                             And ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI
                             And ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI
                             And ResumoEletronicoCartaoEDI.No_Banco = @No_Banco
                             And ResumoEletronicoCartaoEDI.No_Agencia = @No_Agencia
                             And ResumoEletronicoCartaoEDI.No_Conta = @No_Conta
                             And ResumoEletronicoCartaoEDI.Dt_Credito = @Dt_Credito
                             And (ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI
                               Or (@Id_ResumoEletronicoCartaoEDI = 0 -- Quanto é soma ele traz o ID com valor zero
                                   And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3,5)
                                   And ResumoEletronicoCartaoEDI.No_LanCcBancaria IS NULL
                                   And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                                   And Not Exists (SELECT 1 FROM AjusteEDI
                                                   WHERE AjusteEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                                                         And AjusteEDI.Id_ResumoEletronicoCartaoEDI = ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI)
                                   And Not Exists (SELECT 1 FROM ContratoEDI
                                                   WHERE ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                                                         And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                                                         And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                                                         And ContratoEDI.Dt_InicioUtilizacaoEDI IS NOT NULL
                                                         And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda < ContratoEDI.Dt_InicioUtilizacaoEDI Or ResumoEletronicoCartaoEDI.Dt_ResumoVenda IS NULL))
                                   And (Case When @Nm_BandeiraCartaoEDI = 'OUTRAS' Then ResumoEletronicoCartaoEDI.No_ResumoDeVenda Else 0 End = @No_ResumoDeVenda
                                        Or (@Nm_BandeiraCartaoEDI = 'OUTRAS' And ResumoEletronicoCartaoEDI.No_ResumoDeVenda IS NULL And @No_ResumoDeVenda IS NULL))))
                END TRY
                BEGIN CATCH
                    CLOSE DbCursorLancamentos 
                    DEALLOCATE DbCursorLancamentos
                    SET @Ds_Erro = 'Erro ao inclui o lançamento bancário(' + ERROR_MESSAGE() + ')'
                    GOTO Erros
                END CATCH
                
                FETCH NEXT FROM DbCursorLancamentos INTO @Id_ResumoEletronicoCartaoEDI, @Cd_AdministradoraCartaoEDI, @Nm_AdministradoraCartaoEDI, @Cd_BandeiraCartaoEDI, @Nm_BandeiraCartaoEDI, @No_Banco, @No_Agencia, @No_Conta, @Dt_Credito, @Vl_Liquido, @No_ResumoDeVenda
            END
    CLOSE DbCursorLancamentos 
    DEALLOCATE DbCursorLancamentos
    
    -- Varre todas as conta em que houve lançamento para atualizar o saldo
    --Varre todos os registros encontrados carregados no cursor, relação dos créditos por: administradora, bandeira, conta banco e data de crédito
    FETCH NEXT FROM DbCursorContas INTO @No_Banco, @No_Agencia, @No_Conta
        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
            BEGIN
                BEGIN TRY
                    DECLARE @Dt_UltimoFechamento As date
                    SET @Dt_UltimoFechamento = (SELECT Dt_UltimoFechamento
                                                FROM   EmpresaUsuaria
                                                WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria)
                    DECLARE @return_value int
                    
                    EXEC    @return_value = pConBan_AtualizaSaldo
                            @CD_PESSOAUSUARIA =  @CD_PESSOAUSUARIA,
                            @CD_BANCO =  @No_Banco,
                            @CD_AGENCIA =  @No_Agencia,
                            @CD_CONTA =  @No_Conta,
                            @DT_BASEATUALIZACAOSALDO = @Dt_UltimoFechamento,
                            @No_Retorno = @No_Retorno OUTPUT,
                            @Ds_Erro = @Ds_Erro OUTPUT
                    
                    SET @Ds_Erro = (SELECT  @Ds_Erro as N'@Ds_Erro')
                    If @Ds_Erro <> '' GOTO ERROS
                END TRY
                BEGIN CATCH
                    CLOSE DbCursorContas;
                    DEALLOCATE DbCursorContas;
                    SET @Ds_Erro = 'Erro na atualização do saldo da conta corrente bancária(' + ERROR_MESSAGE() + ')'
                    GOTO Erros
                END CATCH
                
                FETCH NEXT FROM DbCursorContas INTO @No_Banco, @No_Agencia, @No_Conta
            END
    CLOSE DbCursorContas 
    DEALLOCATE DbCursorContas
    
    -- Cria os contratos EDI que não existem
    INSERT INTO ContratoEDI (Cd_PessoaUsuaria,Cd_AdministradoraCartaoEDI,Cd_BandeiraCartaoEDI,Dt_InicioUtilizacaoEDI,Tx_Administracao)
    SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,
             ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
             ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,
             Min(ResumoEletronicoCartaoEDI.Dt_Credito) As Dt_InicioUtilizacaoEDI,
             Min(ResumoEletronicoCartaoEDI.Tx_Comissao) As Tx_Administracao
    FROM     ResumoEletronicoCartaoEDI
             LEFT JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
			           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                       And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
    WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And ContratoEDI.Cd_AdministradoraCartaoEDI IS NULL
             And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)
    GROUP BY ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,
             ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
             ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
 
 FIM:
 BEGIN TRY
     CLOSE DbCursorContas;
 END TRY
 BEGIN CATCH
 END CATCH
 
 BEGIN TRY
     DEALLOCATE DbCursorContas;
 END TRY
 BEGIN CATCH
 END CATCH
 
 BEGIN TRY
     CLOSE DbCursorResumoRecebido;
 END TRY
 BEGIN CATCH
 END CATCH
 
 BEGIN TRY
     DEALLOCATE DbCursorResumoRecebido;
 END TRY
 BEGIN CATCH
 END CATCH
 
 BEGIN TRY
     CLOSE DbCursorLancamentos;
 END TRY
 BEGIN CATCH
 END CATCH
 
 BEGIN TRY
     DEALLOCATE DbCursorLancamentos;
 END TRY
 BEGIN CATCH
 END CATCH
GO
-- Abastecimento_CalcularConsumo: script 1528 part 2
-- ============================================================
-- Author:		Carlos Pereira Lima
-- ALTER date: 22/02/2020
-- Description	Alterada
-- ============================================================
CREATE PROCEDURE [dbo].[Abastecimento_CalcularConsumo]
   @Cd_PessoaUsuaria As integer,
   @Cd_Cliente as integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
BEGIN
    SET NOCOUNT ON;

    DECLARE @Cd_Veiculo as Varchar(8)
    DECLARE @Dt_Emissao As datetime
    DECLARE @No_Km As Integer
    DECLARE @No_KmAnterior as Integer
    DECLARE @Qt_KmRodado As Money
    DECLARE @Qt_MediaKmPorLitro As Money
    DECLARE @Qt_Unidade As Money
    DECLARE @Qt_AbastecidaCupom As Integer
	DECLARE @Qt_AbastecidaNfce As Integer

    --BEGIN TRANSACTION

    BEGIN TRY

        --1) Apaga a tabela temporária, caso exista
        if object_id('tempdb..#Placas') is not null
           drop table #Placas

        if object_id('tempdb..#Abastecidas') is not null
           drop table #Abastecidas

	    --2) Cria a tabela temporária
        --2.1) Tabela que vai guardar os cupons fiscais e nfce
        CREATE TABLE #Placas(
                     Cd_Veiculo Varchar(8) NOT NULL)
        --2.2) Tabela que vai guardar os cupons fiscais e nfce
        CREATE TABLE #Abastecidas(
                     Dt_Emissao datetime NOT NULL,
                     No_Km int NOT NULL,
                     Qt_Unidade float NULL,
                     Qt_AbastecidaCupom int NULL,
                     Qt_AbastecidaNfce int NULL)

        --3) Insere as placas do cliente, nas quais deverá ser calculado a média
        --3.1) Verifica as placas de cupom fiscal
        INSERT INTO #Placas
        SELECT Distinct
               Cd_Veiculo
        FROM   CupomFiscal
        WHERE  CupomFiscal.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And CupomFiscal.Cd_Cliente = @Cd_Cliente
               And IsNull(CupomFiscal.Ic_Excluido,0) = 0
               And CupomFiscal.Cd_Veiculo IS NOT NULL
               And CupomFiscal.Dt_Emissao >= DateAdd(day,-181,Convert(date,Getdate()))

        --3.2) Verifica as placas de nfce
        INSERT INTO #Placas
        SELECT Distinct 
               Cd_Veiculo
        FROM   NotaSaida
        WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
               And NotaSaida.Cd_Pessoa = @Cd_Cliente
               And NotaSaida.No_StatusNFe IN (0,1,4)
               And NotaSaida.Cd_Veiculo IS NOT NULL
               And Convert(Date,NotaSaida.Dt_Emissao) >= DateAdd(day,-181,Convert(date,Getdate()))
        ORDER BY 1

        --4) Obtem as placas dos veículos que abasteceram no período, depois ele varre 1 por 1 para ir calculando as médias
        BEGIN TRY
            DECLARE Db_Cursor01 CURSOR FOR 
                    SELECT Distinct 
                           Cd_Veiculo
                    FROM   #Placas
            OPEN Db_Cursor01
            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo
        END TRY
        BEGIN CATCH
            SET @Ds_Erro = 'Erro ao obter relação de placas que deverá calcular média (' + ERROR_MESSAGE() + ')'
            GOTO erro
        END CATCH

        --5) Varre todos os veiculos para calcular a média
        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
        BEGIN
            --5.1 Apaga todas as linhda da tabela temporária, porque mudou de placa
            DELETE #Abastecidas

            --5.2) Insere as abastecidas emitidas por cupom fiscal
            BEGIN TRY
               INSERT INTO #Abastecidas
               SELECT   CupomFiscal.Dt_Emissao,
                        IsNull(CupomFiscal.No_Km,0) As No_Km,
                        Sum(ItemCupomFiscal.Qt_Unidade) As Qt_Unidade,
                        Count(1) As Qt_AbastecidaCupom,
                        0 As Qt_AbastecidaNfce
               FROM     CupomFiscal
                        INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria
                                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora
                                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal
                                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao
                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria
                                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto
               WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo
                        And Produto.Fl_VendBomba <> 0
                        And IsNull(CupomFiscal.Ic_Excluido,0) = 0
                        And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0
                        And CupomFiscal.Dt_Emissao >= DateAdd(day,-181,Convert(date,Getdate()))
               GROUP BY CupomFiscal.Dt_Emissao,
                        CupomFiscal.No_Km
               ORDER BY 1,2
            END TRY
            BEGIN CATCH
                SET @Ds_Erro = 'Erro ao obter os registros (de cupom fiscal) por calculo da média (' + ERROR_MESSAGE() + ')'
                GOTO erro
            END CATCH

            --5.3) Insere as abastecidas emitidas por nfce
            BEGIN TRY
               INSERT INTO #Abastecidas
               SELECT   Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,
                        IsNull(NotaSaida.No_Km,0) As No_Km,
                        Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,
                        0 As Qt_AbastecidaCupom,
                        Count(1) As Qt_AbastecidaNfce
               FROM     NotaSaida
                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria
                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF
                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota
                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria
                                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto
               WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo
                        And Produto.Fl_VendBomba <> 0
                        And NotaSaida.No_StatusNFe IN (0,1,4)
                        And Convert(Date,NotaSaida.Dt_Emissao) >= DateAdd(day,-181,Convert(date,Getdate()))
               GROUP BY Convert(Date,NotaSaida.Dt_Emissao),
                        NotaSaida.No_Km
               ORDER BY 1,2
            END TRY
            BEGIN CATCH
                SET @Ds_Erro = 'Erro ao obter os registros (de NFCE) por calculo da média (' + ERROR_MESSAGE() + ')'
                GOTO erro
            END CATCH

            --5.4) Dentro do veículo declara o cursor para query que obtem a soma do que foi abatecido, agrupado por dia e km            
            BEGIN TRY
                DECLARE Db_Cursor02 CURSOR FOR
                                    SELECT   Dt_Emissao,
                                             IsNull(No_Km,0) As No_Km,
                                             Sum(Qt_Unidade) As Qt_Unidade,
                                             Sum(Qt_AbastecidaCupom) As Qt_AbastecidaCupom,
                                             Sum(Qt_AbastecidaNfce) As Qt_AbastecidaNfce
                                    FROM     #Abastecidas
                                    GROUP BY Dt_Emissao,
                                             No_Km
                                    ORDER BY 1,2
            END TRY
            BEGIN CATCH
                SET @Ds_Erro = 'Erro ao obter os registros por calculo da média (' + ERROR_MESSAGE() + ')'
                GOTO erro
            END CATCH

            --5.5) Abre o cursor com os registros
            BEGIN TRY
                OPEN Db_Cursor02
                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_AbastecidaCupom,@Qt_AbastecidaNfce
            END TRY
            BEGIN CATCH
                SET @Ds_Erro = 'Erro ao carregar os registros por data (' + ERROR_MESSAGE() + ')'
                GOTO erro
            END CATCH

            --5.6) Varre os registros para calculo da média
            SET @No_KmAnterior = 0
            WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
            BEGIN 
                --5.6.1 Faz dos Kms percorridos
                BEGIN TRY
                    SET @Qt_KmRodado = IsNull(@No_Km,0) - IsNull(@No_KmAnterior,0)
                    If @Qt_KmRodado < 0 SET @Qt_KmRodado = 0
                    IF @No_KmAnterior <= 0 SET @Qt_KmRodado = 0
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro no cálculo dos Km rodado (' + ERROR_MESSAGE() + ')'
                    GOTO erro
                END CATCH

                --5.6.2 Faz o cálculo da média
                BEGIN TRY
                    SET @Qt_MediaKmPorLitro = @Qt_KmRodado / @Qt_Unidade
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro no cálculo da média (' + ERROR_MESSAGE() + ')'
                    GOTO erro
                END CATCH

                -- 5.6.3 Grava a média na tabela de cupom fiscal
                BEGIN TRY
                    If @Qt_AbastecidaCupom > 0 
                       BEGIN
                          UPDATE   CupomFiscal
                          SET      No_KmAnterior = IsNull(@No_KmAnterior,0),
                                   Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)
                          FROM     CupomFiscal
                                   INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria
                                              And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora
                                              And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal
                                              And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao
                                   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria
                                              And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto
                          WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo
                                   And CupomFiscal.Dt_Emissao = @Dt_Emissao
                                   And CupomFiscal.No_Km = @No_Km
                                   And IsNull(Produto.Fl_VendBomba,0) <> 0
                                   And IsNull(CupomFiscal.Ic_Excluido,0) = 0
                                   And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)
                                        Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))
                       END
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de cupom fiscal (' + ERROR_MESSAGE() + ')'
                    GOTO erro
                END CATCH

                -- 5.6.4 Grava a média na tabela de nfce
                BEGIN TRY
                    If @Qt_AbastecidaNfce > 0 
                       BEGIN
                          UPDATE   NotaSaida
                          SET      No_KmAnterior = IsNull(@No_KmAnterior,0),
                                   Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)
                          FROM     NotaSaida
                                   INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria
                                              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF
                                              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota
                                   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria
                                              And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto
                          WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo
                                   And Convert(Date,NotaSaida.Dt_Emissao) = @Dt_Emissao
                                   And NotaSaida.No_Km = @No_Km
                                   And IsNull(Produto.Fl_VendBomba,0) <> 0
                                   And NotaSaida.No_StatusNFe IN (0,1,4)
                                   And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)
                                        Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))                       END
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de nota saida (' + ERROR_MESSAGE() + ')'
                    GOTO erro
                END CATCH

                -- 5.6.5 Atribui o Km desse registro para o Km Anterior
                BEGIN TRY
                    SET @No_KmAnterior = IsNull(@No_Km,0)
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro ao transferir o Km atual para o anterior (' + ERROR_MESSAGE() + ')'
                    GOTO erro
                END CATCH
                
                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_AbastecidaCupom,@Qt_AbastecidaNfce
            END

            --5.7) Limpa o cursor Db_Cursor02
            BEGIN TRY
                CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.
                DEALLOCATE Db_Cursor02
            END TRY
            BEGIN CATCH
                SET @Ds_Erro = 'Erro ao desalocar o cursor 2 (' + ERROR_MESSAGE() + ')'
                GOTO erro
            END CATCH
            
            --5.8) Move para a próxima linha
            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo
        END  

        --6) Apaga a tabela temporária
        if object_id('tempdb..#Abastecidas') is not null
           drop table #Abastecidas
        
        --7) Limpa o cursor Db_Cursor01
        BEGIN TRY
            CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.
            DEALLOCATE Db_Cursor01
        END TRY
        BEGIN CATCH
            SET @Ds_Erro = 'Erro ao desalocar o cursor 1 (' + ERROR_MESSAGE() + ')'
            GOTO erro
        END CATCH
        
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao processar o calculo do consumo (' + ERROR_MESSAGE() + ')'
        GOTO erro
    END CATCH
    
    --COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    Return 
    
Erro:
    IF CURSOR_STATUS('global','Db_Cursor01') >= 0 CLOSE Db_Cursor01
    IF CURSOR_STATUS('global','Db_Cursor01') >= -1 DEALLOCATE Db_Cursor01

    IF CURSOR_STATUS('global','Db_Cursor02') >= 0 CLOSE Db_Cursor02
    IF CURSOR_STATUS('global','Db_Cursor02') >= -1 DEALLOCATE Db_Cursor02

    --ROLLBACK;
    SET @No_Retorno = 1
END
GO
-- BaixaRecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira: script 1541 part 2
-- ============================================================
-- Author:		Joana Ribeiro Prado
-- Create date: 30/03/2020
-- Description:	Alterada
-- ============================================================
CREATE PROCEDURE BaixaRecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira
    @Cd_PessoaUsuaria As integer,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT,
    @Ds_Aviso As Varchar(5000) OUTPUT
AS  
    BEGIN TRANSACTION
    
    DECLARE @Dt_InicioControle As Date
    SET @Dt_InicioControle = (SELECT   TOP 1
                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)
                              FROM     ParametroModoControleVendaCartao
                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão
                                       And ParametroModoControleVendaCartao.Dt_Final Is NULL
                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)
    
    -- 1) Inclue registros na tabela ParcelaFechamentoCartaoBandeira (recebido), sem correspondencia na tabela RecebivelCartao
    
    -- 1.1) Grava em tabela temporária, os registros de recebimento, da tabela ParcelaFechamentoCartaoBandeira
    --      que não existe na tabela RecebivelCartao
    BEGIN TRY
       SELECT   ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,
                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_BaixaRecebivelCartao,
                1 As No_TipoBaixaRecebivelCartao,
                RecebivelCartao.Cd_RecebivelCartao,
                ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco As Dt_Recebimento,
                LanCcBancaria.Vl_Lancamento As Vl_Recebido,
                ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento As Vl_Desconto,
                0 As Vl_JurosAntecipacao,
                0 As Vl_Ajuste,
                1 As Ic_Atualizar,
                ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,
                ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,
                ParcelaFechamentoCartaoBandeira.No_Parcela
       INTO     #BaixaRecebivelCartao
       FROM     ParcelaFechamentoCartaoBandeira
                INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao
                           And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao
                INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao
                LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao
                INNER JOIN LanCCBancaria ON LanCCBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And LanCCBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria
                CROSS JOIN Parametro
                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'
       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco >= @Dt_InicioControle
                And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao IS NULL
       ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao    
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.2) Insere os registros na tabela BaixaRecebivelCartao
    BEGIN TRY
        INSERT INTO BaixaRecebivelCartao (
                 Cd_PessoaUsuaria,
                 Cd_BaixaRecebivelCartao,
                 No_TipoBaixaRecebivelCartao,
                 Cd_RecebivelCartao,
                 Dt_Recebimento,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Ic_Atualizar)
        SELECT   Cd_PessoaUsuaria,
                 Cd_BaixaRecebivelCartao,
                 No_TipoBaixaRecebivelCartao,
                 Cd_RecebivelCartao,
                 Dt_Recebimento,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Ic_Atualizar
        FROM     #BaixaRecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
    
    -- 1.3) Atualizar o valor do campo: Cd_BaixaRecebivelCartao
    --      esse campo relaciona as tabelas: ParcelaFechamentoCartaoBandeira e BaixaRecebivelCartao 
    BEGIN TRY
        UPDATE   ParcelaFechamentoCartaoBandeira
        SET      Cd_BaixaRecebivelCartao = #BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
        FROM     #BaixaRecebivelCartao
                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = #BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = #BaixaRecebivelCartao.Cd_FechamentoCartao
                            And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = #BaixaRecebivelCartao.Cd_BandeiraCartao
                            And ParcelaFechamentoCartaoBandeira.No_Parcela = #BaixaRecebivelCartao.No_Parcela
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.4) Atualizar o sequenciador geral, para considerar os registros que foram incluídos
    BEGIN TRY
        UPDATE   SequenciadorGeral
        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)
                                         FROM     BaixaRecebivelCartao
                                                  CROSS JOIN Parametro
                                         WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD),1)
        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Parcela e Recebível
    BEGIN TRY
       UPDATE   BaixaRecebivelCartao
       SET      No_TipoBaixaRecebivelCartao = 1,
                Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao,
                Dt_Recebimento = ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,
                Vl_Recebido = LanCcBancaria.Vl_Lancamento,
                Vl_Desconto = ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento,
                Vl_JurosAntecipacao = 0,
                Vl_Ajuste = 0,
                Ic_Atualizar = 1
       FROM     ParcelaFechamentoCartaoBandeira
                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao
                INNER JOIN LanCCBancaria ON LanCCBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And LanCCBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria
       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao IS NOT NULL
                And (BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao <> 1
                     Or BaixaRecebivelCartao.Cd_RecebivelCartao <> RecebivelCartao.Cd_RecebivelCartao
                     Or BaixaRecebivelCartao.Dt_Recebimento <> ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco
                     Or BaixaRecebivelCartao.Vl_Recebido <> LanCcBancaria.Vl_Lancamento
                     Or BaixaRecebivelCartao.Vl_Desconto <> (ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento)
                     Or BaixaRecebivelCartao.Vl_JurosAntecipacao <> 0
                     Or BaixaRecebivelCartao.Vl_Ajuste <> 0)
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
                
    -- 3) Excluir recebível sem correspondencia resumo
    BEGIN TRY
        DELETE   BaixaRecebivelCartao
        FROM     RecebivelCartao
                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 1
                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
        
        DELETE   RecebivelCartao
        FROM     RecebivelCartao
                 LEFT JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                           And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 1
                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao
    BEGIN TRY
       SELECT   Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber,
                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,
                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,
                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,
                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste
       INTO     #SomaRecebido
       FROM     Recebivelcartao 
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And (Recebivelcartao.Ic_Atualizar <> 0
                     Or EXISTS (SELECT 1
                                FROM   BaixaRecebivelCartao BaixaAtualizar
                                WHERE  BaixaAtualizar.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                                       And BaixaAtualizar.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
                                       And BaixaAtualizar.Ic_Atualizar <> 0))
       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber
       
       UPDATE   RecebivelCartao
       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,
                Vl_Desconto = #SomaRecebido.Vl_Desconto,
                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,
                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,
                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,
                Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
       
       UPDATE   BaixaRecebivelCartao
       SET      Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
    
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 5) Apaga a tabela temporária
    BEGIN TRY
        If object_id('tempdb..#BaixaRecebivelCartao') is not null
           DROP TABLE #BaixaRecebivelCartao
        
        If object_id('tempdb..#SomaRecebido') is not null
           DROP TABLE #SomaRecebido
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 GOTO FIM
    
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 FIM:
GO
-- BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI: script 1671 part 1
-- ============================================================
-- Author:		Fulano de Tal
-- UPDATE date: 16/04/2021
-- Description:	Alterada
-- ============================================================
CREATE PROCEDURE BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI
    @Cd_PessoaUsuaria As integer,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT,
    @Ds_Aviso As Varchar(5000) OUTPUT
AS  
    BEGIN TRANSACTION
    
    -- Declara as variaveis
    DECLARE @Cd_AdministradoraCartaoEDI As Integer
    DECLARE @Cd_BandeiraCartaoEDI As Integer
    DECLARE @No_ResumoDeVenda As Bigint
    DECLARE @Vl_Liquido As Money
    DECLARE @Vl_Bruto As Money
    DECLARE @Dt_Credito As Date
    DECLARE @Cd_BaixaRecebivelCartao As Integer
    DECLARE @Cd_RecebivelCartao As Integer
    DECLARE @Dt_InicioControle As Date
    
	-- 1) Obtem a data de inicio do controle
    SET @Dt_InicioControle = (SELECT   TOP 1
                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)
                              FROM     ParametroModoControleVendaCartao
                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão
                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL
                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)
    
	-- 2) Verifica se o modo de controle configurado correponde a ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2
	IF @Dt_InicioControle IS NULL
	   BEGIN
          SET @Ds_Erro = 'Não encontrada ParametroModoControleVendaCartao com No_ModoControleVendaCartao = 2'
          GOTO Erros
	   END

    -- 3) Inclue registros, são casos em tabela ResumoEletronicoCartaoEDI não tem associação a tabela BaixaRecebivelCartao
    
    -- 3.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI
    --      que não existe na tabela BaixaRecebivelCartao
    BEGIN TRY
       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,
                Convert(Integer,Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Cd_RecebivelCartao ASC)) + Convert(Varchar,Parametro.No_BD)) As Cd_BaixaRecebivelCartao,
                2 As No_TipoBaixaRecebivelCartao,
                NULL As Cd_RecebivelCartao,
                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Recebimento,
                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0
                     Else ResumoEletronicoCartaoEDI.Vl_Liquido
                End As Vl_Recebido,
                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,
                Convert(Money,0) As Vl_JurosAntecipacao,
                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then Convert(Money,ResumoEletronicoCartaoEDI.Vl_Liquido)
                     Else Convert(Money,0)
                End As Vl_Ajuste,
                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
       INTO     #NovoBaixaRecebivelCartao
       FROM     ResumoEletronicoCartaoEDI
                CROSS JOIN Parametro
                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao
                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'
       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)
                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL
                And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle
                And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI
                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)
       ORDER BY ResumoEletronicoCartaoEDI.Dt_Credito
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 3.2) Insere os registros na tabela BaixaRecebivelCartao
    BEGIN TRY
        INSERT   INTO BaixaRecebivelCartao (
                 Cd_PessoaUsuaria,
                 Cd_BaixaRecebivelCartao,
                 No_TipoBaixaRecebivelCartao,
                 Cd_RecebivelCartao,
                 Dt_Recebimento,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Ic_Atualizar,
                 Id_ResumoEletronicoCartaoEDI)
        SELECT   Cd_PessoaUsuaria,
                 Cd_BaixaRecebivelCartao,
                 No_TipoBaixaRecebivelCartao,
                 Cd_RecebivelCartao,
                 Dt_Recebimento,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 1,
                 Id_ResumoEletronicoCartaoEDI
        FROM     #NovoBaixaRecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
    
    -- 3.3) Faz associação do BaixaRecebivelCartao ao RecebivelCartao corespondente
    
    -- 3.3.1) Obterm todas as baixas de recebivel cartão que ainda não foi associada a um recebibel cartão
    BEGIN TRY
        DECLARE DbCursorBaixaRecebivelCartao CURSOR FOR
                SELECT    BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,
                          ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,
                          ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,
                          ResumoEletronicoCartaoEDI.No_ResumoDeVenda,
                          ResumoEletronicoCartaoEDI.Vl_Liquido,
                          ResumoEletronicoCartaoEDI.Vl_Bruto,
                          ResumoEletronicoCartaoEDI.Dt_Credito
                FROM      BaixaRecebivelCartao
                          INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                                     And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = BaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI
                WHERE     BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
				          And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
				          And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
				          And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)
						  And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle
                ORDER BY  ResumoEletronicoCartaoEDI.Dt_Credito
                
                OPEN DbCursorBaixaRecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os resumos de pagamento que ainda não foram processados(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
    
    -- 3.3.2) Varre todas as baixas sem associacao
    FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito
        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
            BEGIN
                -- 3.3.2.1 Como está varendo os recebimentos, para cada recebimento tenta encontra a venda correspondente
				--         Inicialmente tenta com todos os campos de comparação
                SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1
                                                            RecebivelCartao.Cd_RecebivelCartao
                                                  FROM      ResumoEletronicoCartaoEDI As ResumoVenda
                                                            INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria
                                                                       And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao
                                                            LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                                                                       And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                                                  WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                            And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI
                                                            And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI
                                                            And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda
                                                            And IsNull(ResumoVenda.Ic_Duplicado,0) = 0
                                                            And RecebivelCartao.Vl_Saldo > 0
                                                            And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda
                                                            And ResumoVenda.Vl_Bruto = @Vl_Bruto
                                                            And ResumoVenda.Dt_Credito = @Dt_Credito
                                                            And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
                                                  ORDER BY  ResumoVenda.Dt_Credito),0)
                                               
                -- 3.3.2.2 Se não econtrou acima, que seria com a mesma data de crédito, tenta abaixo onde é 
				--         admitido diferente de 10 dias entre a data de crédito
                If @Cd_RecebivelCartao = 0 
                BEGIN                                         
                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1
                                                               RecebivelCartao.Cd_RecebivelCartao
                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda
                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria
                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao
                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI
                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI
                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda
                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0
                                                               And RecebivelCartao.Vl_Saldo > 0
                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda
                                                               And ResumoVenda.Vl_Bruto = @Vl_Bruto
                                                               And Abs(DateDiff(day,ResumoVenda.Dt_Credito,@Dt_Credito)) <= 10
                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
                                                     ORDER BY  ResumoVenda.Dt_Credito),0)
                END

                -- 3.3.2.3 Se não econtrou acima, faz uma nova tentativa onde não exige a mesma data de crédito e
				--         aceita diferença no valor de até 0.02
                If @Cd_RecebivelCartao = 0 
                BEGIN                                         
                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1
                                                               RecebivelCartao.Cd_RecebivelCartao
                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda
                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria
                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao
                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI
                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI
                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda
                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0
                                                               And RecebivelCartao.Vl_Saldo > 0
                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda
                                                               And Abs(ResumoVenda.Vl_Bruto - @Vl_Bruto) <= 0.03
                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
                                                     ORDER BY  ResumoVenda.Dt_Credito),0)
                END

                -- 3.3.2.4 Se não econtrou acima, faz uma nova tentativa onde não ao inves de olhar o valor bruto, 
				--         olha pelo valor líquido
                If @Cd_RecebivelCartao = 0 
                BEGIN                                         
                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1
                                                               RecebivelCartao.Cd_RecebivelCartao
                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda
                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria
                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao
                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI
                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI
                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda
                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0
                                                               And RecebivelCartao.Vl_Saldo > 0
                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda
                                                               And ResumoVenda.Vl_Liquido = @Vl_Liquido
                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
                                                     ORDER BY  ResumoVenda.Dt_Credito),0)
                END
                                
                -- 3.3.2.2 Grava o código do recebível 
                If @Cd_RecebivelCartao > 0 
                BEGIN
                    --3.3.2.2.1 - Faz associação entre BaixaRecebivelCartao e RecebivelCartao
                    BEGIN TRY
                       UPDATE BaixaRecebivelCartao
                       SET    Cd_RecebivelCartao = @Cd_RecebivelCartao,
                              Ic_Atualizar = 1
                       WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
              And Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao
                    END TRY
                    BEGIN CATCH
                       SET @Ds_Erro = 'Erro associar baixa recebivel e recebivel (' + ERROR_MESSAGE() + ')'
                       CLOSE DbCursorBaixaRecebivelCartao
                       DEALLOCATE DbCursorBaixaRecebivelCartao
                       GOTO Erros
                    END CATCH
                END
                
                FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito
            END
    CLOSE DbCursorBaixaRecebivelCartao 
    DEALLOCATE DbCursorBaixaRecebivelCartao
    
    --3.4 Faz associação entre BaixaRecebivelCartao e ResumoEletronicoCartaoEDI
    BEGIN TRY
       UPDATE ResumoEletronicoCartaoEDI
       SET    Cd_BaixaRecebivelCartao = #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao
       FROM   #NovoBaixaRecebivelCartao
              INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria
                         And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI
    END TRY
    BEGIN CATCH
       SET @Ds_Erro = 'Erro associar baixa recebivel e resumo (' + ERROR_MESSAGE() + ')'
       GOTO Erros
    END CATCH
    
    -- 3.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos
    BEGIN TRY
        UPDATE   SequenciadorGeral
        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)
                                         FROM     BaixaRecebivelCartao
                                                  CROSS JOIN Parametro
                                         WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD),1)
        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --4) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível
    BEGIN TRY
        UPDATE   BaixaRecebivelCartao
        SET      Dt_Recebimento = ResumoEletronicoCartaoEDI.Dt_Credito,
                 Vl_Recebido = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End,
                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),
                 Vl_JurosAntecipacao = 0,
                 Vl_Ajuste = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then ResumoEletronicoCartaoEDI.Vl_Liquido Else 0 End,
                 Ic_Atualizar = 1
        FROM     ResumoEletronicoCartaoEDI
                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao
       WHERE     ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)
                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                 And (BaixaRecebivelCartao.Dt_Recebimento <> ResumoEletronicoCartaoEDI.Dt_Credito
                      Or BaixaRecebivelCartao.Vl_Recebido <> Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End
                      Or BaixaRecebivelCartao.Vl_Desconto <> ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido)
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
           
    --5) Excluir recebível sem correspondencia resumo
    BEGIN TRY
        DELETE   BaixaRecebivelCartao
        FROM     BaixaRecebivelCartao
                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2
                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0         
                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
        
    --6) Atualizar o Vl_Saldo da tabela RecebivelCartao
    BEGIN TRY
       SELECT   Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber,
                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,
                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,
                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,
                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste
       INTO     #SomaRecebido
       FROM     Recebivelcartao 
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And (Recebivelcartao.Ic_Atualizar <> 0 
                     Or BaixaRecebivelCartao.Ic_Atualizar <> 0
                     Or Recebivelcartao.Vl_Recebido = 0)
       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber
       
       UPDATE   RecebivelCartao
       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,
                Vl_Desconto = #SomaRecebido.Vl_Desconto,
                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,
                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,
                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,
                Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
       
       UPDATE   BaixaRecebivelCartao
       SET      Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 7) Apaga a tabela temporária
    BEGIN TRY
        If object_id('tempdb..#NovoBaixaRecebivelCartao') is not null
           DROP TABLE #NovoBaixaRecebivelCartao
        If object_id('tempdb..#SomaRecebido') is not null
           DROP TABLE #SomaRecebido
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 FIM:
GO
-- MovimentoDiarioRecebivelCartao_Atualizar: script 1541 part 5
-- ============================================================
-- Author:		Carlos Exemplo Souto
-- Create date: 30/03/2020
-- Description:	Alterada
-- ============================================================
CREATE PROCEDURE MovimentoDiarioRecebivelCartao_Atualizar
    @Cd_PessoaUsuaria As integer,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT,
    @Ds_Aviso As Varchar(5000) OUTPUT
AS  
    BEGIN TRANSACTION
    
    DECLARE @Cd_AdministradoraCartao As integer
    DECLARE @Cd_BandeiraCartao As integer
    DECLARE @Dt_Movimento As Date
    DECLARE @Vl_SaldoInicial As Money
    DECLARE @Vl_SaldoInicialCalculado aS Money
    DECLARE @Vl_VendaLiquida As Money
    DECLARE @Vl_BaixaVenda As Money
    DECLARE @Vl_SaldoFinal As Money
    DECLARE @Vl_SaldoFinalCalculado As Money
    DECLARE @Dt_InicioControle As Date
    
    SET @Dt_InicioControle = (SELECT   TOP 1
                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)
                              FROM     ParametroModoControleVendaCartao
                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão
                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL
                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)
    
    -- 1) Cria a tabela temporária: #MovimentoASomar, várias consultas serão incluidas nessa tabela que será totalizada no final
    BEGIN TRY
        CREATE TABLE #MovimentoASomar(
            Cd_PessoaUsuaria               int      NOT NULL,
            No_QueryInsert                 int      NOT NULL,
            Cd_AdministradoraCartao        int      NOT NULL,
            Cd_BandeiraCartao              int      NOT NULL,
            Dt_Movimento                   datetime NOT NULL,
            Vl_Venda                       money    NOT NULL,
            Vl_DescontoVenda               money    NOT NULL,
            Vl_JurosAntecipacaoVenda       money    NOT NULL,
            Vl_AjusteVenda                 money    NOT NULL,
            Vl_TotalRecebidoNaData         money    NOT NULL,
            Vl_TotalRecebidoAntecipado     money    NOT NULL,
            Vl_RecebidoSemVenda            money    NOT NULL,
            Vl_DescontoRecebimento         money    NOT NULL,
            Vl_JurosAntecipacaoRecebimento money    NOT NULL,
            Vl_AjusteRecebimento           money    NOT NULL)
        END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao criar a tabela para soma do movimento (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --2) Insere as vendas na tabela temporária
    BEGIN TRY
        INSERT INTO #MovimentoASomar
        SELECT   RecebivelCartao.Cd_PessoaUsuaria,
                 1 As No_QueryInsert,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 RecebivelCartao.Dt_Venda As Dt_Movimento,
                 Sum(RecebivelCartao.Vl_AReceber) As Vl_Venda,
                 Sum(RecebivelCartao.Vl_Desconto) As Vl_DescontoVenda,
                 Sum(RecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacaoVenda,
                 Sum(RecebivelCartao.Vl_Ajuste) As Vl_AjusteVenda,
                 0 As Vl_TotalRecebidoNaData,
                 0 As Vl_TotalRecebidoAntecipado,
                 0 As Vl_RecebidoSemVenda,
                 0 As Vl_DescontoRecebimento,
                 0 As Vl_JurosAntecipacaoRecebimento,
                 0 As Vl_AjusteRecebimento
        FROM     RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
        GROUP BY RecebivelCartao.Cd_PessoaUsuaria,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 RecebivelCartao.Dt_Venda
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir a soma das vendas na tabela de movimento (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --3) Inclue as baixas na tabela temporária
    
    --3.1) Inclue na tabela temporária, os registros de baixa de extrato eletrônico que tenham recebível
    BEGIN TRY
        INSERT INTO #MovimentoASomar
        SELECT   RecebivelCartao.Cd_PessoaUsuaria,
                 2 As No_QueryInsert,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento As Dt_Movimento,
                 0 As Vl_Venda,
                 0 As Vl_DescontoVenda,
                 0 As Vl_JurosAntecipacaoVenda,
                 0 As Vl_AjusteVenda,
                 Sum(Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 2 Then  BaixaRecebivelCartao.Vl_Recebido 
                          Else 0
                     End) As Vl_TotalRecebidoNaData,
                 Sum(Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then  BaixaRecebivelCartao.Vl_Recebido 
                          Else 0
                     End) As Vl_TotalRecebidoAntecipado,
                 0 As Vl_RecebidoSemVenda,
                 Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_DescontoRecebimento,
                 Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacaoRecebimento,
                 Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_AjusteRecebimento
        FROM     BaixaRecebivelCartao
                 INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
                 INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And RecebivelCartao.Cd_RecebivelCartao = BaixaRecebivelCartao.Cd_RecebivelCartao
        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And No_TipoBaixaRecebivelCartao = 2 --ResumoEletronicoCartaoEDI
        GROUP BY RecebivelCartao.Cd_PessoaUsuaria,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir a soma das baixas de extrato eletrônico com recebível (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --3.2) Inclue na tabela temporária, os registros de baixa de extrato eletrônico que NÃO tenham recebível
    BEGIN TRY
        INSERT INTO #MovimentoASomar
        SELECT   BaixaRecebivelCartao.Cd_PessoaUsuaria,
                 3 As No_QueryInsert,
                 IsNull((SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, 
                                      -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI
                                BandeiraCartao.Cd_AdministradoraCartao
                         FROM   BandeiraCartaoContratoEDI 
                                INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_BandeiraCartao = BandeiraCartaoContratoEDI.Cd_BandeiraCartao
                         WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                                And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI
                                And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI),0) As Cd_AdministradoraCartao,
                                  IsNull((SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, 
                                      -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI
                                Cd_BandeiraCartao
                         FROM   BandeiraCartaoContratoEDI 
                         WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                                And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI
                                And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI),0) As Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento As Dt_Movimento,
                 0 As Vl_Venda,
                 0 As Vl_DescontoVenda,
                 0 As Vl_JurosAntecipacaoVenda,
                 0 As Vl_AjusteVenda,
                 Sum(Case When ResumoEletronicoCartaoEDI.Dt_ResumoVenda < ContratoEDI.Dt_InicioUtilizacaoEDI 
				               Or ResumoEletronicoCartaoEDI.Dt_ResumoVenda < @Dt_InicioControle Then 0
				          When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 2 Then  BaixaRecebivelCartao.Vl_Recebido 
                          Else 0
                     End) As Vl_TotalRecebidoNaData,
                 Sum(Case When ResumoEletronicoCartaoEDI.Dt_ResumoVenda < ContratoEDI.Dt_InicioUtilizacaoEDI 
				               Or ResumoEletronicoCartaoEDI.Dt_ResumoVenda < @Dt_InicioControle Then 0
					      When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then  BaixaRecebivelCartao.Vl_Recebido 
                          Else 0
                     End) As Vl_TotalRecebidoAntecipado,
                 Sum(Case When ResumoEletronicoCartaoEDI.Dt_ResumoVenda < ContratoEDI.Dt_InicioUtilizacaoEDI 
				               Or ResumoEletronicoCartaoEDI.Dt_ResumoVenda < @Dt_InicioControle Then BaixaRecebivelCartao.Vl_Recebido
					 Else 0
					 End) As Vl_RecebidoSemVenda,
                 0 As Vl_DescontoRecebimento,
                 0 As Vl_JurosAntecipacaoRecebimento,
                 0 As Vl_AjusteRecebimento
        FROM     BaixaRecebivelCartao
                 INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                 LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And RecebivelCartao.Cd_RecebivelCartao = BaixaRecebivelCartao.Cd_RecebivelCartao
        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And No_TipoBaixaRecebivelCartao = 2 --ResumoEletronicoCartaoEDI
                 And RecebivelCartao.Cd_RecebivelCartao IS NULL
        GROUP BY BaixaRecebivelCartao.Cd_PessoaUsuaria,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento,
                 ContratoEDI.Cd_AdministradoraCartaoEDI,
                 ContratoEDI.Cd_BandeiraCartaoEDI
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir a soma das baixas de extrato eletrônico sem recebível (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --3.3) Inclue na tabela temporária, os registros de baixa de parcela fechamento cartão que tenham recebível
    BEGIN TRY
        INSERT INTO #MovimentoASomar
        SELECT   RecebivelCartao.Cd_PessoaUsuaria,
                 4 As No_QueryInsert,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento As Dt_Movimento,
                 0 As Vl_Venda,
                 0 As Vl_DescontoVenda,
                 0 As Vl_JurosAntecipacaoVenda,
                 0 As Vl_AjusteVenda,
                 Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_TotalRecebidoNaData,
                 0 As Vl_TotalRecebidoAntecipado,
                 0 As Vl_RecebidoSemVenda,
                 Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_DescontoRecebimento,
                 Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacaoRecebimento,
                 Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_AjusteRecebimento
        FROM     BaixaRecebivelCartao
                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                           And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
                 INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = BaixaRecebivelCartao.Cd_RecebivelCartao
        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria 
                 And No_TipoBaixaRecebivelCartao = 1 --CreditoBancarioConformeAgendamento
        GROUP BY RecebivelCartao.Cd_PessoaUsuaria,
                 RecebivelCartao.Cd_AdministradoraCartao,
                 RecebivelCartao.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir a soma das baixas de parcela fechamento cartão que tenha recebível relacionado (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --3.4) Inclue na tabela temporária, os registros de baixa de parcela fechamento cartão que NÃO tenham recebível
    --      que não existe na tabela RecebivelCartao
    BEGIN TRY
        INSERT INTO #MovimentoASomar
        SELECT   BaixaRecebivelCartao.Cd_PessoaUsuaria,
                 5 As No_QueryInsert,
                 FechamentoCartao.Cd_AdministradoraCartao,
                 FechamentoCartaoBandeira.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento As Dt_Movimento,
                 0 As Vl_Venda,
                 0 As Vl_DescontoVenda,
                 0 As Vl_JurosAntecipacaoVenda,
                 0 As Vl_AjusteVenda,
                 0 As Vl_TotalRecebidoNaData,
                 0 As Vl_TotalRecebidoAntecipado,
                 Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_RecebidoSemVenda,
                 0 As Vl_DescontoRecebimento,
                 0 As Vl_JurosAntecipacaoRecebimento,
                 0 As Vl_AjusteRecebimento
        FROM     BaixaRecebivelCartao
                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
                 INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                            And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao
                            And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao
                 INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria
                            And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao
                 LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                            And RecebivelCartao.Cd_RecebivelCartao = BaixaRecebivelCartao.Cd_RecebivelCartao
        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And No_TipoBaixaRecebivelCartao = 1 --CreditoBancarioConformeAgendamento
                 And RecebivelCartao.Cd_RecebivelCartao IS NULL
        GROUP BY BaixaRecebivelCartao.Cd_PessoaUsuaria,
                 FechamentoCartao.Cd_AdministradoraCartao,
                 FechamentoCartaoBandeira.Cd_BandeiraCartao,
                 BaixaRecebivelCartao.Dt_Recebimento
        
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir a soma das baixas de parcela fechamento cartão que NÃO tenha recebível relacionado (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --4) Como o objetivo é somar as vendas por dia, cria uma tabela temporária com a soma
    BEGIN TRY
        SELECT   Cd_PessoaUsuaria,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Movimento,
                 Sum(Vl_Venda) As Vl_Venda,
                 Sum(Vl_DescontoVenda) As Vl_DescontoVenda,
                 Sum(Vl_JurosAntecipacaoVenda) As Vl_JurosAntecipacaoVenda,
                 Sum(Vl_AjusteVenda) As Vl_AjusteVenda,
                 Sum(Vl_TotalRecebidoNaData) As Vl_TotalRecebidoNaData,
                 Sum(Vl_TotalRecebidoAntecipado) As Vl_TotalRecebidoAntecipado,
                 Sum(Vl_RecebidoSemVenda) As Vl_RecebidoSemVenda,
                 Sum(Vl_DescontoRecebimento) As Vl_DescontoRecebimento,
                 Sum(Vl_JurosAntecipacaoRecebimento) As Vl_JurosAntecipacaoRecebimento,
                 Sum(Vl_AjusteRecebimento) As Vl_AjusteRecebimento
        INTO     #MovimentoTotal
        FROM     #MovimentoASomar
        WHERE    Cd_AdministradoraCartao <> 0
                 And Cd_BandeiraCartao <> 0
        GROUP BY Cd_PessoaUsuaria,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Movimento    
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao somar os valores de venda e baixa (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --5) Atualiza a tabela MovimentoDiarioRecebivelCartao com os valores somados no passo anterior
    
    --5.1) Insere as somas na tabela MovimentoDiarioRecebivelCartao, para os casos em que não existe registro na tabela MovimentoDiarioRecebivelCartao
    BEGIN TRY
        INSERT INTO MovimentoDiarioRecebivelCartao (
                 Cd_PessoaUsuaria,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Movimento,
                 Vl_SaldoInicial,
                 Vl_Venda,
                 Vl_DescontoVenda,
                 Vl_JurosAntecipacaoVenda,
                 Vl_AjusteVenda,
                 Vl_SaldoFinal,
                 Vl_TotalRecebidoNaData,
                 Vl_TotalRecebidoAntecipado,
                 Vl_RecebidoSemVenda,
                 Vl_DescontoRecebimento,
                 Vl_JurosAntecipacaoRecebimento,
                 Vl_AjusteRecebimento,
                 Ic_Atualizar)
        SELECT   #MovimentoTotal.Cd_PessoaUsuaria,
                 #MovimentoTotal.Cd_AdministradoraCartao,
                 #MovimentoTotal.Cd_BandeiraCartao,
                 #MovimentoTotal.Dt_Movimento,
                 0 As Vl_SaldoInicial,
                 #MovimentoTotal.Vl_Venda,
                 #MovimentoTotal.Vl_DescontoVenda,
                 #MovimentoTotal.Vl_JurosAntecipacaoVenda,
                 #MovimentoTotal.Vl_AjusteVenda,
                 0 As Vl_SaldoFinal,
                 #MovimentoTotal.Vl_TotalRecebidoNaData,
                 #MovimentoTotal.Vl_TotalRecebidoAntecipado,
                 #MovimentoTotal.Vl_RecebidoSemVenda,
                 #MovimentoTotal.Vl_DescontoRecebimento,
                 #MovimentoTotal.Vl_JurosAntecipacaoRecebimento,
                 #MovimentoTotal.Vl_AjusteRecebimento,
                 Ic_Atualizar = 1
        FROM     #MovimentoTotal
                 LEFT JOIN MovimentoDiarioRecebivelCartao ON MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria = #MovimentoTotal.Cd_PessoaUsuaria
                           And MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao = #MovimentoTotal.Cd_AdministradoraCartao
                           And MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao = #MovimentoTotal.Cd_BandeiraCartao
                           And MovimentoDiarioRecebivelCartao.Dt_Movimento = #MovimentoTotal.Dt_Movimento
        WHERE    MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --5.2) atualiza tabela MovimentoDiarioRecebivelCartao, para os casos em que existe registro na tabela MovimentoDiarioRecebivelCartao
    BEGIN TRY
        UPDATE   MovimentoDiarioRecebivelCartao
        SET      Vl_Venda = #MovimentoTotal.Vl_Venda,
                 Vl_DescontoVenda = #MovimentoTotal.Vl_DescontoVenda,
                 Vl_JurosAntecipacaoVenda = #MovimentoTotal.Vl_JurosAntecipacaoVenda,
                 Vl_AjusteVenda = #MovimentoTotal.Vl_AjusteVenda,
                 Vl_TotalRecebidoNaData = #MovimentoTotal.Vl_TotalRecebidoNaData,
                 Vl_TotalRecebidoAntecipado = #MovimentoTotal.Vl_TotalRecebidoAntecipado,
                 Vl_RecebidoSemVenda = #MovimentoTotal.Vl_RecebidoSemVenda,
                 Vl_DescontoRecebimento = #MovimentoTotal.Vl_DescontoRecebimento,
                 Vl_JurosAntecipacaoRecebimento = #MovimentoTotal.Vl_JurosAntecipacaoRecebimento,
                 Vl_AjusteRecebimento = #MovimentoTotal.Vl_AjusteRecebimento,
                 Ic_Atualizar = 1
        FROM     #MovimentoTotal
                 INNER JOIN MovimentoDiarioRecebivelCartao ON MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria = #MovimentoTotal.Cd_PessoaUsuaria
                            And MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao = #MovimentoTotal.Cd_AdministradoraCartao
                            And MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao = #MovimentoTotal.Cd_BandeiraCartao
                            And MovimentoDiarioRecebivelCartao.Dt_Movimento = #MovimentoTotal.Dt_Movimento
        WHERE    MovimentoDiarioRecebivelCartao.Vl_Venda <> #MovimentoTotal.Vl_Venda
                 Or MovimentoDiarioRecebivelCartao.Vl_DescontoVenda <> #MovimentoTotal.Vl_DescontoVenda
                 Or MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoVenda <> #MovimentoTotal.Vl_JurosAntecipacaoVenda
                 Or MovimentoDiarioRecebivelCartao.Vl_AjusteVenda <> #MovimentoTotal.Vl_AjusteVenda
                 Or MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoNaData <> #MovimentoTotal.Vl_TotalRecebidoNaData
                 Or MovimentoDiarioRecebivelCartao.Vl_TotalRecebidoAntecipado <> #MovimentoTotal.Vl_TotalRecebidoAntecipado
                 Or MovimentoDiarioRecebivelCartao.Vl_RecebidoSemVenda <> #MovimentoTotal.Vl_RecebidoSemVenda
                 Or MovimentoDiarioRecebivelCartao.Vl_DescontoRecebimento <> #MovimentoTotal.Vl_DescontoRecebimento
                 Or MovimentoDiarioRecebivelCartao.Vl_JurosAntecipacaoRecebimento <> #MovimentoTotal.Vl_JurosAntecipacaoRecebimento
                 Or MovimentoDiarioRecebivelCartao.Vl_AjusteRecebimento <> #MovimentoTotal.Vl_AjusteRecebimento
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    --5.3) exclui da tabela MovimentoDiarioRecebivelCartao, os registros que não tem correspondencia na tabela temporária
    BEGIN TRY
        DELETE   MovimentoDiarioRecebivelCartao 
        FROM     MovimentoDiarioRecebivelCartao 
                 LEFT JOIN #MovimentoTotal ON #MovimentoTotal.Cd_PessoaUsuaria = MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria
                           And #MovimentoTotal.Cd_AdministradoraCartao = MovimentoDiarioRecebivelCartao.Cd_AdministradoraCartao
                           And #MovimentoTotal.Cd_BandeiraCartao = MovimentoDiarioRecebivelCartao.Cd_BandeiraCartao
                           And #MovimentoTotal.Dt_Movimento = MovimentoDiarioRecebivelCartao.Dt_Movimento
        WHERE    #MovimentoTotal.Cd_BandeiraCartao IS NULL
                 And MovimentoDiarioRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
        
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 6) Atualizar saldo inicial e final da tabela MovimentoDiarioRecebivelCartao 
    
    -- 6.1) Obtem a combinação: Administradora + Bandeira, para iniciar o processo de atualização do saldo
    BEGIN TRY
        DECLARE DbAdministradoraBandeiraProcessar CURSOR FOR
                SELECT   Cd_AdministradoraCartao,
                         Cd_BandeiraCartao
                FROM     MovimentoDiarioRecebivelCartao
                WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                GROUP BY Cd_AdministradoraCartao,
                         Cd_BandeiraCartao
                OPEN DbAdministradoraBandeiraProcessar
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 6.2) Varre cada combinação de Administrador + Bandeira para atualizar o saldo
    BEGIN TRY
        FETCH NEXT FROM DbAdministradoraBandeiraProcessar INTO @Cd_AdministradoraCartao,@Cd_BandeiraCartao
            WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
            BEGIN
                -- 6.2.1) Zera o saldo porque mudou a combinação de Administradora + Bandeira
                SET @Vl_SaldoInicialCalculado = 0
                
                -- 6.2.2) Obtem todos os lançamento para combinação: Administradora + Bandeira
                BEGIN TRY
                    DECLARE DbMovimento CURSOR FOR
                            SELECT   Dt_Movimento,
                                     Vl_SaldoInicial,
                                     Vl_Venda - Vl_DescontoVenda As Vl_VendaLiquida,
                                     Vl_TotalRecebidoNaData + Vl_TotalRecebidoAntecipado As Vl_BaixaVenda,
                                     Vl_SaldoFinal
                            FROM     MovimentoDiarioRecebivelCartao
                            WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                     And Cd_AdministradoraCartao = @Cd_AdministradoraCartao
                                     And Cd_BandeiraCartao = @Cd_BandeiraCartao
                            ORDER BY Dt_Movimento
                            OPEN DbMovimento
                    END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro ao obter os registros de movimento da combinação: administradora e bandeira (' + ERROR_MESSAGE() + ')'
                    CLOSE DbAdministradoraBandeiraProcessar
                    DEALLOCATE DbAdministradoraBandeiraProcessar    
                    GOTO Erros
                END CATCH
                
                -- 6.2.3) Varre cada combinação de Administrador + Bandeira para atualizar o saldo
                BEGIN TRY
                    FETCH NEXT FROM DbMovimento INTO @Dt_Movimento, @Vl_SaldoInicial, @Vl_VendaLiquida, @Vl_BaixaVenda, @Vl_SaldoFinal
                        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
                        BEGIN
                            SET @Vl_SaldoFinalCalculado = @Vl_SaldoInicialCalculado + @Vl_VendaLiquida - @Vl_BaixaVenda
                            
                            -- 6.2.3.1) Atualiza o registro no banco de dados
                            UPDATE MovimentoDiarioRecebivelCartao
                            SET    Vl_SaldoInicial = @Vl_SaldoInicialCalculado,
                                   Vl_SaldoFinal = @Vl_SaldoFinalCalculado
                            WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                   And Cd_AdministradoraCartao = @Cd_AdministradoraCartao
                                   And Cd_BandeiraCartao = @Cd_BandeiraCartao
                                   And Dt_Movimento = @Dt_Movimento
                                   And (Vl_SaldoInicial <> @Vl_SaldoInicialCalculado
                                        Or Vl_SaldoFinal <> @Vl_SaldoFinalCalculado)
                            
                            -- 6.2.3.2) Atualiza os valores das variaveis de controle
                            SET @Vl_SaldoInicialCalculado = @Vl_SaldoFinalCalculado
                            SET @Vl_SaldoFinalCalculado = 0
                            
                            FETCH NEXT FROM DbMovimento INTO @Dt_Movimento, @Vl_SaldoInicial, @Vl_VendaLiquida, @Vl_BaixaVenda, @Vl_SaldoFinal
                        END
                    CLOSE DbMovimento
                    DEALLOCATE DbMovimento
                END TRY
                BEGIN CATCH
                    SET @Ds_Erro = 'Erro ao processar a atualização do saldo (' + ERROR_MESSAGE() + ')'
                    CLOSE DbAdministradoraBandeiraProcessar
                    DEALLOCATE DbAdministradoraBandeiraProcessar    
                    CLOSE DbMovimento
                    DEALLOCATE DbMovimento
                    GOTO Erros
                END CATCH
                
                FETCH NEXT FROM DbAdministradoraBandeiraProcessar INTO @Cd_AdministradoraCartao,@Cd_BandeiraCartao
            END
        CLOSE DbAdministradoraBandeiraProcessar
        DEALLOCATE DbAdministradoraBandeiraProcessar    
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao processar a atualização do saldo (' + ERROR_MESSAGE() + ')'
        CLOSE DbAdministradoraBandeiraProcessar
        DEALLOCATE DbAdministradoraBandeiraProcessar    
        GOTO Erros
    END CATCH            
    
   --7) Apaga as tabelas temporárias
   if object_id('tempdb..#MovimentoASomar') is not null
   Drop Table #MovimentoASomar
   
   if object_id('tempdb..#MovimentoTotal') is not null
   Drop Table #MovimentoTotal
   
   --8) Grava as transações
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 GOTO FIM
    
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 FIM:
GO
-- RecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira: script 1588 part 2
-- ============================================================
-- Author:		Pedro Almeida Silva
-- Create date: 04/08/2020
-- Description:	Alterada
-- ============================================================
CREATE PROCEDURE RecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira
    @Cd_PessoaUsuaria As integer,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT,
    @Ds_Aviso As Varchar(5000) OUTPUT
AS  
    BEGIN TRANSACTION
    
    DECLARE @Dt_InicioControle As Date
    SET @Dt_InicioControle = (SELECT   TOP 1
                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)
                              FROM     ParametroModoControleVendaCartao
                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão
                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL
                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)
        
    -- 1) Inclue registros na tabela ParcelaFechamentoCartaoBandeira, sem correspondencia na tabela RecebivelCartao
    
    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ParcelaFechamentoCartaoBandeira
    --      que não existe na tabela RecebivelCartao
    BEGIN TRY
       SELECT   ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,
                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_RecebivelCartao,
                1 As No_TipoRecebivelCartao,
                FechamentoCartao.Cd_AdministradoraCartao,
                ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,
                FechamentoCartao.Dt_FechamentoCartao As Dt_Venda,
                ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco As Dt_Vencimento,
                ParcelaFechamentoCartaoBandeira.Vl_Venda As Vl_AReceber,
                0 As Vl_Recebido,
                IsNull(ItemDespesa.Vl_Lancamento,0) Vl_Desconto,
                0 As Vl_JurosAntecipacao,
                0 As Vl_Ajuste,
                ParcelaFechamentoCartaoBandeira.Vl_Venda - IsNull(ItemDespesa.Vl_Lancamento,0) As Vl_Saldo,
                ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,
                ParcelaFechamentoCartaoBandeira.No_Parcela
       INTO     #NovoRecebivelCartao
       FROM     ParcelaFechamentoCartaoBandeira
                INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao
                           And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao
                INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao
                LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                           And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa
                           And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa
                CROSS JOIN Parametro
                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_RecebivelCartao'
       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
                And FechamentoCartao.Dt_FechamentoCartao >= @Dt_InicioControle
       ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.2) Apaga registros da tabela temporária que esteja sem informações de administradora e bandeira
    BEGIN TRY
       DELETE   #NovoRecebivelCartao
       WHERE    Cd_AdministradoraCartao IS NULL
                Or Cd_BandeiraCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir registros sem administradora ou bandeira(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
       
    -- 1.3) Insere os registros na tabela RecebivelCartao
    BEGIN TRY
        INSERT   INTO RecebivelCartao (
                 Cd_PessoaUsuaria,
                 Cd_RecebivelCartao,
                 No_TipoRecebivelCartao,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Venda,
                 Dt_Vencimento,
                 Vl_AReceber,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Vl_Saldo,
                 Ic_Atualizar)
        SELECT   Cd_PessoaUsuaria,
                 Cd_RecebivelCartao,
                 No_TipoRecebivelCartao,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Venda,
                 Dt_Vencimento,
                 Vl_AReceber,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Vl_Saldo,
                 1
        FROM     #NovoRecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
    
    -- 1.4) Atualizar o valor do campo: Cd_RecebivelCartao
    --      esse campo relaciona as tabelas: ParcelaFechamentoCartaoBandeira e RecebivelCartao 
    BEGIN TRY
        UPDATE   ParcelaFechamentoCartaoBandeira
        SET      Cd_RecebivelCartao = #NovoRecebivelCartao.Cd_RecebivelCartao
        FROM     #NovoRecebivelCartao
                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = #NovoRecebivelCartao.Cd_FechamentoCartao
                            And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = #NovoRecebivelCartao.Cd_BandeiraCartao
                            And ParcelaFechamentoCartaoBandeira.No_Parcela = #NovoRecebivelCartao.No_Parcela
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos
    BEGIN TRY
        UPDATE   SequenciadorGeral
        SET      No_Sequencial = IsNull((SELECT   Max(Cd_RecebivelCartao / 10)
                                         FROM     RecebivelCartao
                                                  CROSS JOIN Parametro
                                         WHERE    Cd_RecebivelCartao % 10 = Parametro.No_BD),1)
        WHERE    Nm_Atributo = 'Cd_RecebivelCartao'
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualizar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Parcela e Recebível
    BEGIN TRY
        UPDATE   RecebivelCartao
        SET      Dt_Venda = FechamentoCartao.Dt_FechamentoCartao,
                 Dt_Vencimento = ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,
                 Vl_AReceber = ParcelaFechamentoCartaoBandeira.Vl_Venda,
                 Vl_Desconto = IsNull(ItemDespesa.Vl_Lancamento,0),
                 Vl_Saldo = IsNull(ParcelaFechamentoCartaoBandeira.Vl_Venda,0) - IsNull(ItemDespesa.Vl_Lancamento,0),
                 Ic_Atualizar = 1
        FROM     RecebivelCartao
                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                            And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao
                            And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao
                 INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria
                            And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao
                 LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria
                            And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa
                             And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa
        WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And (FechamentoCartao.Dt_FechamentoCartao <> RecebivelCartao.Dt_Venda
                      Or ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco <> RecebivelCartao.Dt_Vencimento
                      Or ParcelaFechamentoCartaoBandeira.Vl_Venda <> RecebivelCartao.Vl_AReceber
                      Or IsNull(ItemDespesa.Vl_Lancamento,0) <> RecebivelCartao.Vl_Desconto)
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
                
    -- 3) Excluir recebível sem correspondencia resumo
    BEGIN TRY
        DELETE   BaixaRecebivelCartao
        FROM     RecebivelCartao
                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 1
                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
        
        DELETE   RecebivelCartao
        FROM     RecebivelCartao
                 LEFT JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                           And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 1
                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao
    BEGIN TRY
       SELECT   Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber,
                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,
                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,
                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,
                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste
       INTO     #SomaRecebido
       FROM     Recebivelcartao 
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And (Recebivelcartao.Ic_Atualizar <> 0
                     Or EXISTS (SELECT 1
                                FROM   BaixaRecebivelCartao BaixaAtualizar
                                WHERE  BaixaAtualizar.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                                       And BaixaAtualizar.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
                                       And BaixaAtualizar.Ic_Atualizar <> 0))
       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber
       
       UPDATE   RecebivelCartao
       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,
                Vl_Desconto = #SomaRecebido.Vl_Desconto,
                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,
                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,
                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,
                Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
       
       UPDATE   BaixaRecebivelCartao
       SET      Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
    
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 5) Apaga a tabela temporária
    BEGIN TRY
        If object_id('tempdb..#NovoRecebivelCartao') is not null
           DROP TABLE #NovoRecebivelCartao
        
        If object_id('tempdb..#SomaRecebido') is not null
           DROP TABLE #SomaRecebido
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao apagar tabela temporária (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 FIM:
GO
-- RecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI: script 1576 part 2
-- ============================================================
-- Author:		Carlos Pereira Lima
-- UPDATE date: 07/07/2020
-- Description:	Alterada
-- ============================================================
 CREATE PROCEDURE RecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI
    @Cd_PessoaUsuaria As integer,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT,
    @Ds_Aviso As Varchar(5000) OUTPUT
AS  
    BEGIN TRANSACTION
    
    DECLARE @Nm_BandeiraCartaoEDI As Varchar(50)
    DECLARE @Dt_InicioControle As Date
    
    SET @Dt_InicioControle = (SELECT   TOP 1
                                       ParametroModoControleVendaCartao.Dt_Inicial
                              FROM     ParametroModoControleVendaCartao
                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão
                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL
                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)

    
    -- 1) Inclue registros na tabela ResumoEletronicoCartaoEDI, sem correspondencia na tabela RecebivelCartao
    
    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI
    --      que não existe na tabela RecebivelCartao
    BEGIN TRY
       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,
                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_RecebivelCartao,
                2 As No_TipoRecebivelCartao,
                (SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, 
                              -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI
                        BandeiraCartao.Cd_AdministradoraCartao
                 FROM   BandeiraCartaoContratoEDI 
                        INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_BandeiraCartao = BandeiraCartaoContratoEDI.Cd_BandeiraCartao
                 WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ContratoEDI.Cd_PessoaUsuaria
                        And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI
                        And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI) As Cd_AdministradoraCartao,
                (SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, 
                              -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI
                        Cd_BandeiraCartao
                 FROM   BandeiraCartaoContratoEDI 
                 WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ContratoEDI.Cd_PessoaUsuaria
                        And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI
                        And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI) As Cd_BandeiraCartao,
                ResumoEletronicoCartaoEDI.Dt_CapturaTransacao As Dt_Venda,
                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Vencimento,
                ResumoEletronicoCartaoEDI.Vl_Bruto As Vl_AReceber,
                0 As Vl_Recebido,
                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,
                0 As Vl_JurosAntecipacao,
                0 As Vl_Ajuste,
                ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Saldo,
                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
       INTO     #NovoRecebivelCartao
       FROM     ResumoEletronicoCartaoEDI
                CROSS JOIN Parametro
                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = ResumoEletronicoCartaoEDI.Cd_RecebivelCartao
                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_RecebivelCartao'
       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (1)
                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                And ResumoEletronicoCartaoEDI.Cd_RecebivelCartao IS NULL
                And ResumoEletronicoCartaoEDI.Dt_CapturaTransacao >= @Dt_InicioControle
                And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI
                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)
       ORDER BY ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.2) Verificar se existem registros da tabela temporária que esteja sem informações de administradora e bandeira
    --      caso exista, inclui o nome das bandeiras no campo de avisos (retornado pela procedure)
    BEGIN TRY
       DECLARE DbResumoSemBandeira CURSOR FOR
               SELECT   Distinct 
                        AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI + ' - ' +
                        BandeiraCartaoEDI.Nm_BandeiraCartaoEDI As Nm_BandeiraCartaoEDI
               FROM     #NovoRecebivelCartao
                        INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria
                                   And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoRecebivelCartao.Id_ResumoEletronicoCartaoEDI
                        INNER JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                        INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
               WHERE    Cd_AdministradoraCartao IS NULL
                        Or Cd_BandeiraCartao IS NULL
       OPEN DbResumoSemBandeira
       FETCH NEXT FROM DbResumoSemBandeira INTO @Nm_BandeiraCartaoEDI
           WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
           BEGIN
               If @Ds_Aviso IS NULL SET @Ds_Aviso = 'Ignorado processamento de algumas vendas, não foi(ram) configurado(s) contrato EDI para a(s) bandeira(s):'
               Set @Ds_Aviso = @Ds_Aviso + @Nm_BandeiraCartaoEDI + ','
               FETCH NEXT FROM DbResumoSemBandeira INTO @Nm_BandeiraCartaoEDI
           END
       CLOSE DbResumoSemBandeira
       DEALLOCATE DbResumoSemBandeira
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao mostrar venda ignoradas (' + ERROR_MESSAGE() + ')'
        CLOSE DbResumoSemBandeira
        DEALLOCATE DbResumoSemBandeira
        GOTO Erros
    END CATCH       
    
    -- 1.3) Apaga registros da tabela temporária que esteja sem informações de administradora e bandeira
    BEGIN TRY
       DELETE   #NovoRecebivelCartao
       WHERE    Cd_AdministradoraCartao IS NULL
                Or Cd_BandeiraCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir registros sem administradora ou bandeira(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
       
    -- 1.4) Insere os registros na tabela RecebivelCartao
    BEGIN TRY
        INSERT   INTO RecebivelCartao (
                 Cd_PessoaUsuaria,
                 Cd_RecebivelCartao,
                 No_TipoRecebivelCartao,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Venda,
                 Dt_Vencimento,
                 Vl_AReceber,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Vl_Saldo,
                 Ic_Atualizar,
              Id_ResumoEletronicoCartaoEDI)
        SELECT   Cd_PessoaUsuaria,
                 Cd_RecebivelCartao,
                 No_TipoRecebivelCartao,
                 Cd_AdministradoraCartao,
                 Cd_BandeiraCartao,
                 Dt_Venda,
                 Dt_Vencimento,
                 Vl_AReceber,
                 Vl_Recebido,
                 Vl_Desconto,
                 Vl_JurosAntecipacao,
                 Vl_Ajuste,
                 Vl_Saldo,
                 1,
              Id_ResumoEletronicoCartaoEDI
        FROM     #NovoRecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH       
    
    -- 1.5) Atualizar o valor do campo: Cd_RecebivelCartao
    --      esse campo relaciona as tabelas: ResumoEletronicoCartaoEDI e RecebivelCartao 
    BEGIN TRY
        UPDATE   ResumoEletronicoCartaoEDI
        SET      Cd_RecebivelCartao = #NovoRecebivelCartao.Cd_RecebivelCartao
        FROM     #NovoRecebivelCartao
                 INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria
                            And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoRecebivelCartao.Id_ResumoEletronicoCartaoEDI
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 1.6) Atualizar o sequenciador geral, para considerar os registros que foram incluídos
    BEGIN TRY
        UPDATE   SequenciadorGeral
        SET      No_Sequencial = IsNull((SELECT   Max(Cd_RecebivelCartao / 10)
                                         FROM     RecebivelCartao
                                                  CROSS JOIN Parametro
                                         WHERE    Cd_RecebivelCartao % 10 = Parametro.No_BD),1)
        WHERE    Nm_Atributo = 'Cd_RecebivelCartao'
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível
    BEGIN TRY
        UPDATE   RecebivelCartao
        SET      Dt_Venda = ResumoEletronicoCartaoEDI.Dt_CapturaTransacao,
                 Dt_Vencimento = ResumoEletronicoCartaoEDI.Dt_Credito,
                 Vl_AReceber = ResumoEletronicoCartaoEDI.Vl_Bruto,
                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),
                 Vl_Saldo = ResumoEletronicoCartaoEDI.Vl_Liquido,
                 Ic_Atualizar = 1
        FROM     ResumoEletronicoCartaoEDI
                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI
                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI
                 INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria
                            And RecebivelCartao.Cd_RecebivelCartao = ResumoEletronicoCartaoEDI.Cd_RecebivelCartao
        WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (1)
                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0
                 And (ResumoEletronicoCartaoEDI.Dt_CapturaTransacao <> RecebivelCartao.Dt_Venda
                      Or ResumoEletronicoCartaoEDI.Dt_Credito <> RecebivelCartao.Dt_Vencimento
                      Or ResumoEletronicoCartaoEDI.Vl_Bruto <> RecebivelCartao.Vl_AReceber
                      Or (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido) <> RecebivelCartao.Vl_Desconto)
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
                
    -- 3) Excluir recebível sem correspondencia resumo
    BEGIN TRY
        DELETE   BaixaRecebivelCartao
        FROM     RecebivelCartao
                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 1
                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL
        
        DELETE   RecebivelCartao
        FROM     RecebivelCartao
                 LEFT JOIN ResumoEletronicoCartaoEDI As ResumoRecebivel ON ResumoRecebivel.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                           And ResumoRecebivel.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 LEFT JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria
                                And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao
                 LEFT JOIN ResumoEletronicoCartaoEDI As ResumoBaixa ON ResumoBaixa.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria
                           And ResumoBaixa.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao
        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                 And RecebivelCartao.No_TipoRecebivelCartao = 2
                 And IsNull(ResumoRecebivel.Ic_Duplicado,0) = 0         
                 And ResumoRecebivel.Cd_RecebivelCartao IS NULL
                 And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL
                 And ResumoBaixa.Cd_BaixaRecebivelCartao IS NULL
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
        
    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao
    BEGIN TRY
       SELECT   Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber,
                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,
                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,
                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,
                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste
       INTO     #SomaRecebido
       FROM     Recebivelcartao 
                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria
                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao
       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                And (Recebivelcartao.Ic_Atualizar <> 0
                     Or EXISTS (SELECT 1 FROM BaixaRecebivelCartao As BaixaMarcada WHERE BaixaMarcada.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria And BaixaMarcada.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao And BaixaMarcada.Ic_Atualizar <> 0))
       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,
                Recebivelcartao.Cd_RecebivelCartao,
                Recebivelcartao.Vl_AReceber
       
       UPDATE   RecebivelCartao
       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,
                Vl_Desconto = #SomaRecebido.Vl_Desconto,
                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,
                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,
                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,
                Ic_Atualizar = 0
       FROM     #SomaRecebido
                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria
                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 5) Limpa o campo Ic_Atualizar, esse campo é gravado nos registros novos, tem como objetivo marcar os registros que precisam ser totalizados
    BEGIN TRY
       UPDATE   RecebivelCartao
       SET      Ic_Atualizar = 0
       WHERE    Ic_Atualizar = 1
                And Cd_PessoaUsuaria = @Cd_PessoaUsuaria
       
       UPDATE   BaixaRecebivelCartao
       SET      Ic_Atualizar = 0
       WHERE    Ic_Atualizar = 1
                And Cd_PessoaUsuaria = @Cd_PessoaUsuaria
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao limpar o campo atualizar para os registros em baixa (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    -- 6) Apaga a tabela temporária
    BEGIN TRY
        If object_id('tempdb..#NovoRecebivelCartao') is not null
           DROP TABLE #NovoRecebivelCartao
           
        If object_id('tempdb..#SomaRecebido') is not null
           DROP TABLE #SomaRecebido
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH        
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''
 FIM:
GO
-- pGerarVendaCartaoEmpresaUsuaria: script 1419 part 1
-- ============================================================
-- Author:		Joao Pereira Santos
-- Create date: 24/07/2019
-- Description:	Adicionou a EmpresaUsuaria como chave
--              no TipoRecebimento E BandeiraCartao
-- ============================================================
CREATE PROCEDURE [dbo].[pGerarVendaCartaoEmpresaUsuaria]
    @Cd_PessoaUsuaria As int,
    @No_Impressora As tinyint,
    @No_CupomFiscal As int,
    @Dt_Emissao As date,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT
AS  
BEGIN
    SET NOCOUNT ON;
    
    DECLARE @No_Recebimento As int
    DECLARE @Cd_BandeiraCartao As int
    DECLARE @Dt_Vencimento As Date
    DECLARE @Dt_Fechamento As Date
    DECLARE @Ic_Fechada As Bit
    DECLARE @Vl_Recebimento As Money
    DECLARE @Qt_Parcelas As int
    
    DECLARE @No_Parcela As int
    DECLARE @Vl_DemaisParcelas As Money
    DECLARE @Vl_PrimeiraParcela as Money

	DECLARE @Cd_VendaCartaoSequenciador As Int
	DECLARE @Cd_MaiorVendaCartao As Int

	-- Corrige problema no sequenciador geral, estava perdendo o sequenciador
	SELECT @Cd_VendaCartaoSequenciador = No_Sequencial
    FROM   SequenciadorGeral
    WHERE  Nm_Atributo = 'Cd_VendaCartao'

	Select @Cd_MaiorVendaCartao = MAX(Cd_VendaCartao)
    FROM   VendaCartao

	If @Cd_VendaCartaoSequenciador <= @Cd_MaiorVendaCartao
	   BEGIN
	      UPDATE SequenciadorGeral
		  SET    No_Sequencial = @Cd_MaiorVendaCartao + 1
		  WHERE  Nm_Atributo = 'Cd_VendaCartao'
	   END

    BEGIN TRANSACTION

    -- Obtém todos os recebimento que ainda não foi gerado registro na tabela 'VendaCartao'
    BEGIN TRY
        DECLARE DbCursorRecebimentoSemVendaCartao CURSOR FOR
                SELECT   Recebimento.No_Recebimento,
                         BandeiraCartao.Cd_BandeiraCartao,
                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Vencimento,
                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Fechamento,
                         0 As Ic_Fechada,
                         Recebimento.Vl_Recebimento,
                         BandeiraCartao.Qt_Parcelas
                FROM     Recebimento
                         INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
                                    And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento
                         INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria
                                    And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora
                                    And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal
                                    And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao
                         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
						                           And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento
                         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria
						                          And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao
                         LEFT  JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
                                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento
                WHERE    RecebimentoCupom.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                      And CupomFiscal.No_Impressora = @No_Impressora
                      And CupomFiscal.No_CupomFiscal = @No_CupomFiscal
                      And CupomFiscal.Dt_Emissao = @Dt_Emissao
                         And VendaCartao.No_Recebimento Is Null
                         And Recebimento.Vl_Recebimento > 0
                         And CupomFiscal.Ic_CupomConcluido <> 0
                ORDER BY RecebimentoCupom.Dt_Emissao Desc
                OPEN DbCursorRecebimentoSemVendaCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os os recebimentos sem venda cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas
       WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
       BEGIN
             BEGIN TRY
                
                SET @No_Parcela = 1
                SET @Vl_DemaisParcelas = Round(@Vl_Recebimento / @Qt_Parcelas,2,1)
                SET @Vl_PrimeiraParcela = @Vl_Recebimento - (@Vl_DemaisParcelas * (@Qt_Parcelas - 1))
                
                WHILE @No_Parcela <= @Qt_Parcelas
                BEGIN
                    
                    --Se for a primeira parcela
                    If @No_Parcela = 1
                    BEGIN
                       INSERT INTO VendaCartao
                                  (No_Recebimento
                                  ,Cd_PessoaUsuaria
                                  ,Cd_BandeiraCartao
                                  ,Cd_VendaCartao
                                  ,Dt_Vencimento
                                  ,Dt_Fechamento
                                  ,Ic_Fechada
                                  ,Vl_VendaCartao
                                  ,No_Parcela)
                            VALUES
                                  (@No_Recebimento
                                  ,@Cd_PessoaUsuaria
                                  ,@Cd_BandeiraCartao
                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')
                                  ,@Dt_Vencimento
                                  ,@Dt_Fechamento
                                  ,@Ic_Fechada
                                  ,@Vl_PrimeiraParcela
                                  ,@No_Parcela)
                    END
                    Else
                    BEGIN
                       INSERT INTO VendaCartao
                                  (No_Recebimento
                                  ,Cd_PessoaUsuaria
                                  ,Cd_BandeiraCartao
                                  ,Cd_VendaCartao
                                  ,Dt_Vencimento
                                  ,Dt_Fechamento
                                  ,Ic_Fechada
                                  ,Vl_VendaCartao
                                  ,No_Parcela)
                            VALUES
                                  (@No_Recebimento
                                  ,@Cd_PessoaUsuaria
                                  ,@Cd_BandeiraCartao
                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')
                                  ,@Dt_Vencimento
                                  ,@Dt_Fechamento
                                  ,@Ic_Fechada
                                  ,@Vl_DemaisParcelas
                                  ,@No_Parcela)
                    END
                    
                    --Incrementa o sequenciador
                    Update   SequenciadorGeral
                    SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)
                    WHERE    Nm_Atributo = 'Cd_VendaCartao'
                    
                    --Incrementa a vária que conta as parcelas
                    SET @No_Parcela = @No_Parcela + 1
                    SET @Dt_Vencimento = DATEADD(Day,30,@Dt_Vencimento)
                    SET @Dt_Fechamento = DATEADD(Day,30,@Dt_Fechamento)
                END
             END TRY
             BEGIN CATCH
                 SET @Ds_Erro = 'Erro na geração da venda cartão (' + ERROR_MESSAGE() + ')'
                 GOTO Erros
             END CATCH
          FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas
       END      
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
    
 FIM:
    --Fecha o cursor
    BEGIN TRY
        CLOSE DbCursorRecebimentoSemVendaCartao 
    END TRY
    BEGIN CATCH
        --Se der errado, não tem tratamento do erro
    END CATCH
    
    --Desaloca o cursor
    BEGIN TRY
        DEALLOCATE DbCursorRecebimentoSemVendaCartao
    END TRY
    BEGIN CATCH
        --Se der errado, não tem tratamento do erro
    END CATCH
    
END
GO
-- pGerarVendaCartaoNotaSaidaEmpresaUsuaria: script 1457 part 5
-- ============================================================
-- Author:		Marcos Oliveira
-- Create date: 19/09/2019
-- Description:	Adicionou a EmpresaUsuaria como chave
--              no TipoRecebimento E BandeiraCartao
-- ============================================================
CREATE PROCEDURE pGerarVendaCartaoNotaSaidaEmpresaUsuaria
    @Cd_PessoaUsuaria As int,
    @Cd_TipoNF As tinyint,
    @No_Nota As int,
    @No_Retorno as integer OUTPUT,
    @Ds_Erro as Varchar(300) OUTPUT
AS  
BEGIN
    SET NOCOUNT ON;
    
    DECLARE @No_Recebimento As int
    DECLARE @Cd_BandeiraCartao As int
    DECLARE @Dt_Vencimento As Date
    DECLARE @Dt_Fechamento As Date
    DECLARE @Ic_Fechada As Bit
    DECLARE @Vl_Recebimento As Money
    DECLARE @Qt_Parcelas As int
    
    DECLARE @No_Parcela As int
    DECLARE @Vl_DemaisParcelas As Money
    DECLARE @Vl_PrimeiraParcela as Money

	DECLARE @Cd_VendaCartaoSequenciador As Int
	DECLARE @Cd_MaiorVendaCartao As Int

	-- Corrige problema no sequenciador geral, estava perdendo o sequenciador
	SELECT @Cd_VendaCartaoSequenciador = No_Sequencial
    FROM   SequenciadorGeral
    WHERE  Nm_Atributo = 'Cd_VendaCartao'

	Select @Cd_MaiorVendaCartao = MAX(Cd_VendaCartao)
    FROM   VendaCartao

	If @Cd_VendaCartaoSequenciador <= @Cd_MaiorVendaCartao
	   BEGIN
	      UPDATE SequenciadorGeral
		  SET    No_Sequencial = @Cd_MaiorVendaCartao + 1
		  WHERE  Nm_Atributo = 'Cd_VendaCartao'
	   END

    BEGIN TRANSACTION

    -- Obtém todos os recebimento que ainda não foi gerado registro na tabela 'VendaCartao'
    BEGIN TRY
        DECLARE DbCursorRecebimentoSemVendaCartao CURSOR FOR
                SELECT   Recebimento.No_Recebimento,
                         BandeiraCartao.Cd_BandeiraCartao,
                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Vencimento,
                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Fechamento,
                         0 As Ic_Fechada,
                         Recebimento.Vl_Recebimento,
                         BandeiraCartao.Qt_Parcelas
                FROM     Recebimento
                         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
                                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento
                         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria
                                    And NotaSaida.Cd_TipoNF  = RecebimentoNotaSaida.Cd_TipoNF 
                                    And NotaSaida.No_Nota  = RecebimentoNotaSaida.No_Nota 
                         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
						                           And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento
                         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria
						                          And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao
                         LEFT  JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria
                                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento
                WHERE    RecebimentoNotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                      And NotaSaida.Cd_TipoNF = @Cd_TipoNF
                      And NotaSaida.No_Nota = @No_Nota
                      And VendaCartao.No_Recebimento Is Null
                      And Recebimento.Vl_Recebimento > 0
                      And NotaSaida.No_StatusNFe In (0,1,4)
                ORDER BY NotaSaida.Dt_Emissao Desc
                OPEN DbCursorRecebimentoSemVendaCartao
    END TRY
    BEGIN CATCH
        SET @Ds_Erro = 'Erro ao obter os os recebimentos sem venda cartão (' + ERROR_MESSAGE() + ')'
        GOTO Erros
    END CATCH
    
    FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas
       WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS
       BEGIN
             BEGIN TRY
                
                SET @No_Parcela = 1
                SET @Vl_DemaisParcelas = Round(@Vl_Recebimento / @Qt_Parcelas,2,1)
                SET @Vl_PrimeiraParcela = @Vl_Recebimento - (@Vl_DemaisParcelas * (@Qt_Parcelas - 1))
                
                WHILE @No_Parcela <= @Qt_Parcelas
                BEGIN
                    
                    --Se for a primeira parcela
                    If @No_Parcela = 1
                    BEGIN
                       INSERT INTO VendaCartao
                                  (No_Recebimento
                                  ,Cd_PessoaUsuaria
                                  ,Cd_BandeiraCartao
                                  ,Cd_VendaCartao
                                  ,Dt_Vencimento
                                  ,Dt_Fechamento
                                  ,Ic_Fechada
                                  ,Vl_VendaCartao
                                  ,No_Parcela)
                            VALUES
                                  (@No_Recebimento
                                  ,@Cd_PessoaUsuaria
                                  ,@Cd_BandeiraCartao
                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')
                                  ,@Dt_Vencimento
                                  ,@Dt_Fechamento
                                  ,@Ic_Fechada
                                  ,@Vl_PrimeiraParcela
                                  ,@No_Parcela)
                    END
                    Else
                    BEGIN
                       INSERT INTO VendaCartao
                                  (No_Recebimento
                                  ,Cd_PessoaUsuaria
                                  ,Cd_BandeiraCartao
                                  ,Cd_VendaCartao
                                  ,Dt_Vencimento
                                  ,Dt_Fechamento
                                  ,Ic_Fechada
                                  ,Vl_VendaCartao
                                  ,No_Parcela)
                            VALUES
                                  (@No_Recebimento
                                  ,@Cd_PessoaUsuaria
                                  ,@Cd_BandeiraCartao
                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')
                                  ,@Dt_Vencimento
                                  ,@Dt_Fechamento
                                  ,@Ic_Fechada
                                  ,@Vl_DemaisParcelas
                                  ,@No_Parcela)
                    END
                    
                    --Incrementa o sequenciador
                    Update   SequenciadorGeral
                    SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)
                    WHERE    Nm_Atributo = 'Cd_VendaCartao'
                    
                    --Incrementa a vária que conta as parcelas
                    SET @No_Parcela = @No_Parcela + 1
                    SET @Dt_Vencimento = DATEADD(Day,30,@Dt_Vencimento)
                    SET @Dt_Fechamento = DATEADD(Day,30,@Dt_Fechamento)
                END
             END TRY
             BEGIN CATCH
                 SET @Ds_Erro = 'Erro na geração da venda cartão (' + ERROR_MESSAGE() + ')'
                 GOTO Erros
             END CATCH
          FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas
       END      
    
    COMMIT TRANSACTION
    SET @Ds_Erro = ''
    SET @No_Retorno = 0
 GOTO FIM
 
 ERROS:
    ROLLBACK
    SET @No_Retorno = 1
    
 FIM:
    --Fecha o cursor
    BEGIN TRY
        CLOSE DbCursorRecebimentoSemVendaCartao 
    END TRY
    BEGIN CATCH
        --Se der errado, não tem tratamento do erro
    END CATCH
    
    --Desaloca o cursor
    BEGIN TRY
        DEALLOCATE DbCursorRecebimentoSemVendaCartao
    END TRY
    BEGIN CATCH
        --Se der errado, não tem tratamento do erro
    END CATCH
    
END
GO
-- pConBan_AtualizaSaldo: no upgrade script holds its text; written from its callers (ConBanDALSqlServer._AtualizaSaldoConBan,
-- ExtratoEletronicoCartaoEDI_Processar): from @Dt_BaseAtualizacaoSaldo on (all of them when it is NULL), each entry of the
-- account gets as Vl_Saldo the balance after it, in the order of the account's statement (Dt_LanPrevisto, then number),
-- starting from the balance of the last entry before that date. @No_Retorno 0 and @Ds_Erro '' on success, 1 and the
-- message on failure.
CREATE PROCEDURE pConBan_AtualizaSaldo
   @Cd_PessoaUsuaria As integer,
   @Cd_Banco As smallint,
   @Cd_Agencia As smallint,
   @Cd_Conta As integer,
   @Dt_BaseAtualizacaoSaldo As Date,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   DECLARE @No_LanCcBancaria integer
   DECLARE @Vl_Lancamento decimal(18,4)
   DECLARE @Vl_Saldo decimal(18,4)

   BEGIN TRY
      SET @Vl_Saldo = IsNull((SELECT   TOP 1 Vl_Saldo
                              FROM     LanCcBancaria
                              WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And Cd_Banco = @Cd_Banco
                                       And Cd_Agencia = @Cd_Agencia
                                       And Cd_Conta = @Cd_Conta
                                       And Dt_LanPrevisto < @Dt_BaseAtualizacaoSaldo
                              ORDER BY Dt_LanPrevisto Desc, No_LanCcBancaria Desc),0)

      DECLARE DbCursorSaldo CURSOR FOR
              SELECT   No_LanCcBancaria,
                       IsNull(Vl_Lancamento,0)
              FROM     LanCcBancaria
              WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                       And Cd_Banco = @Cd_Banco
                       And Cd_Agencia = @Cd_Agencia
                       And Cd_Conta = @Cd_Conta
                       And (Dt_LanPrevisto >= @Dt_BaseAtualizacaoSaldo Or @Dt_BaseAtualizacaoSaldo IS NULL)
              ORDER BY Dt_LanPrevisto, No_LanCcBancaria
      OPEN DbCursorSaldo

      FETCH NEXT FROM DbCursorSaldo INTO @No_LanCcBancaria, @Vl_Lancamento
      WHILE @@FETCH_STATUS = 0
          BEGIN
              SET @Vl_Saldo = @Vl_Saldo + @Vl_Lancamento

              UPDATE LanCcBancaria
              SET    Vl_Saldo = @Vl_Saldo,
                     Ic_Sincronizado = 0
              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                     And No_LanCcBancaria = @No_LanCcBancaria
                     And IsNull(Vl_Saldo,0) <> @Vl_Saldo

              FETCH NEXT FROM DbCursorSaldo INTO @No_LanCcBancaria, @Vl_Lancamento
          END
      CLOSE DbCursorSaldo
      DEALLOCATE DbCursorSaldo
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao atualizar o saldo da conta bancária (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- ProducaoProduto_IncluirDeVendaCaixa: no upgrade script holds its text; written from its caller (CaixaDALSqlServer
-- AtualizarEstoqueDaProducaoEInsumos, run by CaixaBP.AlterarCaixa on each change of a shift's situation): each product
-- sold in the shift's notes that has a recipe (InsumoProducao) becomes one production of the shift (ProducaoProduto,
-- ItemProduzido with the quantity sold, ItemInsumoProducao with the inputs it took), and its stock moves in the Kardex:
-- the inputs go out (27) and the product comes in (17), so the sale's own exit (20) leaves the product where it was and
-- takes the inputs from stock. 17 and 27 are codes the enumerations leave free, in the ranges the stock procedures count
-- as entries (10-19) and exits (20-29); 13/23 belong to packaging transfers (KardexBP deletes those without their
-- ItemTransfEmbalagem) and 20 to sales. The inputs are valued at their last purchase cost, the product at the cost of
-- its inputs. What an earlier call registered for the shift is undone first.
-- @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE ProducaoProduto_IncluirDeVendaCaixa
   @Cd_PessoaUsuaria As integer,
   @Cd_Caixa As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   DECLARE @Cd_Funcionario integer
   DECLARE @Dt_Producao date
   DECLARE @Cd_ProducaoProduto integer
   DECLARE @Cd_Kardex integer
   DECLARE @Cd_Produto integer
   DECLARE @Qt_Produzida decimal(18,4)
   DECLARE @Vl_CustoProduto decimal(18,4)
   DECLARE @Cd_ProdutoInsumo integer
   DECLARE @Qt_Insumo decimal(18,4)
   DECLARE @Vl_CustoInsumo decimal(18,4)

   BEGIN TRY
      SELECT @Cd_Funcionario = Cd_Funcionario,
             @Dt_Producao = Convert(Date, Dt_Abertura)
      FROM   Caixa
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And Cd_Caixa = @Cd_Caixa

      -- Desfaz a produção já registrada para o caixa
      DELETE FROM Kardex
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And (Cd_Kardex IN (SELECT ItemInsumoProducao.Cd_Kardex
                                FROM   ItemInsumoProducao
                                       INNER JOIN ProducaoProduto ON ProducaoProduto.Cd_PessoaUsuaria = ItemInsumoProducao.Cd_PessoaUsuaria
                                                  And ProducaoProduto.Cd_ProducaoProduto = ItemInsumoProducao.Cd_ProducaoProduto
                                WHERE  ProducaoProduto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                       And ProducaoProduto.Cd_Caixa = @Cd_Caixa)
                  Or Cd_Kardex IN (SELECT ItemProduzido.Cd_Kardex
                                   FROM   ItemProduzido
                                          INNER JOIN ProducaoProduto ON ProducaoProduto.Cd_PessoaUsuaria = ItemProduzido.Cd_PessoaUsuaria
                                                     And ProducaoProduto.Cd_ProducaoProduto = ItemProduzido.Cd_ProducaoProduto
                                   WHERE  ProducaoProduto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                          And ProducaoProduto.Cd_Caixa = @Cd_Caixa))
      DELETE FROM ItemInsumoProducao
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And Cd_ProducaoProduto IN (SELECT Cd_ProducaoProduto FROM ProducaoProduto WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Caixa = @Cd_Caixa)
      DELETE FROM ItemProduzido
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And Cd_ProducaoProduto IN (SELECT Cd_ProducaoProduto FROM ProducaoProduto WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Caixa = @Cd_Caixa)
      DELETE FROM ProducaoProduto
      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
             And Cd_Caixa = @Cd_Caixa

      -- Os produtos com receita vendidos nas notas do caixa que não foram canceladas
      DECLARE DbCursorProduzido CURSOR LOCAL FOR
              SELECT   ItemNotaSaida.Cd_Produto,
                       Sum(ItemNotaSaida.Qt_Unidade)
              FROM     NotaSaida
                       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria
                                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF
                                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota
              WHERE    NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                       And NotaSaida.Cd_Caixa = @Cd_Caixa
                       And IsNull(NotaSaida.Ic_Cancelada,0) = 0
                       And IsNull(NotaSaida.No_StatusNFe,0) NOT IN (2,3,5,9,10)
                       And IsNull(ItemNotaSaida.Ic_Excluido,0) = 0
                       And Exists(SELECT * FROM InsumoProducao
                                  WHERE  InsumoProducao.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria
                                         And InsumoProducao.Cd_Produto = ItemNotaSaida.Cd_Produto)
              GROUP BY ItemNotaSaida.Cd_Produto
              HAVING   Sum(ItemNotaSaida.Qt_Unidade) > 0
              ORDER BY ItemNotaSaida.Cd_Produto
      OPEN DbCursorProduzido
      FETCH NEXT FROM DbCursorProduzido INTO @Cd_Produto, @Qt_Produzida
      WHILE @@FETCH_STATUS = 0
          BEGIN
              SET @Cd_ProducaoProduto = (SELECT Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD))
                                         FROM   SequenciadorGeral, Parametro
                                         WHERE  Nm_Atributo = 'Cd_ProducaoProduto')
              UPDATE SequenciadorGeral SET No_Sequencial = No_Sequencial + 1 WHERE Nm_Atributo = 'Cd_ProducaoProduto'

              INSERT INTO ProducaoProduto (Cd_PessoaUsuaria, Cd_ProducaoProduto, Cd_Caixa, Cd_Funcionario, Dt_ProducaoProduto, Ic_Sincronizado)
              VALUES (@Cd_PessoaUsuaria, @Cd_ProducaoProduto, @Cd_Caixa, @Cd_Funcionario, @Dt_Producao, 0)

              SET @Vl_CustoProduto = 0
              DECLARE DbCursorInsumo CURSOR LOCAL FOR
                      SELECT InsumoProducao.Cd_ProdutoInsumo,
                             InsumoProducao.Qt_Unidade * @Qt_Produzida,
                             IsNull((SELECT   TOP 1 Kardex.Vl_Unitario
                                     FROM     Kardex
                                     WHERE    Kardex.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria
                                              And Kardex.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo
                                              And Kardex.Cd_TipoMovimentoKardex = 10
                                     ORDER BY Kardex.Dt_Movimento Desc, Kardex.Cd_Kardex Desc),0)
                      FROM   InsumoProducao
                      WHERE  InsumoProducao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                             And InsumoProducao.Cd_Produto = @Cd_Produto
              OPEN DbCursorInsumo
              FETCH NEXT FROM DbCursorInsumo INTO @Cd_ProdutoInsumo, @Qt_Insumo, @Vl_CustoInsumo
              WHILE @@FETCH_STATUS = 0
                  BEGIN
                      SET @Cd_Kardex = (SELECT Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD))
                                        FROM   SequenciadorGeral, Parametro
                                        WHERE  Nm_Atributo = 'Cd_Kardex')
                      UPDATE SequenciadorGeral SET No_Sequencial = No_Sequencial + 1 WHERE Nm_Atributo = 'Cd_Kardex'

                      INSERT INTO Kardex (Cd_Almoxarifado, Cd_Kardex, Cd_PessoaUsuaria, Cd_Produto, Cd_TipoKardex, Cd_TipoMovimentoKardex, Dt_Movimento, Ic_Sincronizado, Qt_Unidade, Vl_Unitario)
                      VALUES (1, @Cd_Kardex, @Cd_PessoaUsuaria, @Cd_ProdutoInsumo, 1, 27, @Dt_Producao, 0, @Qt_Insumo, @Vl_CustoInsumo)
                      INSERT INTO ItemInsumoProducao (Cd_PessoaUsuaria, Cd_ProducaoProduto, Cd_Produto, Cd_ProdutoProduzido, Cd_Kardex, Qt_Unidade, Ic_Sincronizado)
                      VALUES (@Cd_PessoaUsuaria, @Cd_ProducaoProduto, @Cd_ProdutoInsumo, @Cd_Produto, @Cd_Kardex, @Qt_Insumo, 0)

                      SET @Vl_CustoProduto = @Vl_CustoProduto + @Qt_Insumo * @Vl_CustoInsumo
                      FETCH NEXT FROM DbCursorInsumo INTO @Cd_ProdutoInsumo, @Qt_Insumo, @Vl_CustoInsumo
                  END
              CLOSE DbCursorInsumo
              DEALLOCATE DbCursorInsumo

              SET @Cd_Kardex = (SELECT Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD))
                                FROM   SequenciadorGeral, Parametro
                                WHERE  Nm_Atributo = 'Cd_Kardex')
              UPDATE SequenciadorGeral SET No_Sequencial = No_Sequencial + 1 WHERE Nm_Atributo = 'Cd_Kardex'

              INSERT INTO Kardex (Cd_Almoxarifado, Cd_Kardex, Cd_PessoaUsuaria, Cd_Produto, Cd_TipoKardex, Cd_TipoMovimentoKardex, Dt_Movimento, Ic_Sincronizado, Qt_Unidade, Vl_Unitario)
              VALUES (1, @Cd_Kardex, @Cd_PessoaUsuaria, @Cd_Produto, 1, 17, @Dt_Producao, 0, @Qt_Produzida, @Vl_CustoProduto / @Qt_Produzida)
              INSERT INTO ItemProduzido (Cd_PessoaUsuaria, Cd_ProducaoProduto, Cd_Produto, Cd_Kardex, Qt_Unidade, Ic_Sincronizado)
              VALUES (@Cd_PessoaUsuaria, @Cd_ProducaoProduto, @Cd_Produto, @Cd_Kardex, @Qt_Produzida, 0)

              FETCH NEXT FROM DbCursorProduzido INTO @Cd_Produto, @Qt_Produzida
          END
      CLOSE DbCursorProduzido
      DEALLOCATE DbCursorProduzido
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao incluir a produção dos produtos vendidos no caixa (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- pLanCaixaGeral_AtualizaSaldo: no upgrade script holds its text; written from its callers (LanCaixaGeralDALSqlServer,
-- through CaixaBP.LancarValoresNoCaixaGeral when it reconciles and LanCaixaGeralBP.AtualizaSaldoCaixaGeral): each entry
-- of the company's general cash book gets as Vl_Saldo the balance after it. The reconciled entries come first, in the
-- order the cash book's balance is read (Dt_Conciliacao, then number: the last one holds the balance in the cash),
-- then the entries not yet reconciled, by date and number, as what the cash will hold once they are.
-- @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE pLanCaixaGeral_AtualizaSaldo
   @Cd_PessoaUsuaria As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   DECLARE @No_LancamentoCaixaGeral integer
   DECLARE @Vl_Lancamento decimal(18,4)
   DECLARE @Vl_Saldo decimal(18,4)

   BEGIN TRY
      SET @Vl_Saldo = 0
      DECLARE DbCursorSaldo CURSOR LOCAL FOR
              SELECT   No_LancamentoCaixaGeral,
                       IsNull(Vl_Lancamento,0)
              FROM     LanCaixaGeral
              WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
              ORDER BY IsNull(Ic_Conciliado,0) Desc,
                       Case When IsNull(Ic_Conciliado,0) = 1 Then Dt_Conciliacao Else Dt_Lancamento End,
                       No_LancamentoCaixaGeral
      OPEN DbCursorSaldo

      FETCH NEXT FROM DbCursorSaldo INTO @No_LancamentoCaixaGeral, @Vl_Lancamento
      WHILE @@FETCH_STATUS = 0
          BEGIN
              SET @Vl_Saldo = @Vl_Saldo + @Vl_Lancamento

              UPDATE LanCaixaGeral
              SET    Vl_Saldo = @Vl_Saldo,
                     Ic_Sincronizado = 0
              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                     And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral
                     And IsNull(Vl_Saldo,0) <> @Vl_Saldo

              FETCH NEXT FROM DbCursorSaldo INTO @No_LancamentoCaixaGeral, @Vl_Lancamento
          END
      CLOSE DbCursorSaldo
      DEALLOCATE DbCursorSaldo
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao atualizar o saldo do caixa geral (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- AtualizaSaldo: no upgrade script holds its text; written from its caller (LanCaixaGeralDALSqlServer, through
-- LanCaixaGeralBP.AtualizaSaldo): the same balance of the general cash book as pLanCaixaGeral_AtualizaSaldo, which
-- it runs.
CREATE PROCEDURE AtualizaSaldo
   @Cd_PessoaUsuaria As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   EXEC pLanCaixaGeral_AtualizaSaldo
        @Cd_PessoaUsuaria = @Cd_PessoaUsuaria,
        @No_Retorno = @No_Retorno OUTPUT,
        @Ds_Erro = @Ds_Erro OUTPUT
GO
-- pSaldoDiarioContaGerencial_AtualizaSaldo: no upgrade script holds its text; written from its caller
-- (ContaGerencialDALSqlServer, through ContaGerencialBP.AtualizaSaldoContaGerencialComStoreProcedure, which deletes the
-- company's rows first): one SaldoDiarioContaGerencial row per management account and day with entries
-- (LanContaGerencial), its credits (the positive entries), its debits (the negative ones, as a positive amount), and
-- the account's balance before and after the day. @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE pSaldoDiarioContaGerencial_AtualizaSaldo
   @Cd_PessoaUsuaria As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   DECLARE @Cd_ContaGerencial integer
   DECLARE @Cd_ContaAnterior integer
   DECLARE @Dt_Lancamento date
   DECLARE @Vl_Credito decimal(18,4)
   DECLARE @Vl_Debito decimal(18,4)
   DECLARE @Vl_Saldo decimal(18,4)

   BEGIN TRY
      DELETE FROM SaldoDiarioContaGerencial WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria

      SET @Cd_ContaAnterior = NULL
      SET @Vl_Saldo = 0
      DECLARE DbCursorDia CURSOR LOCAL FOR
              SELECT   Cd_ContaGerencial,
                       Convert(Date, Dt_Lancamento),
                       Sum(Case When Vl_Lancamento > 0 Then Vl_Lancamento Else 0 End),
                       Sum(Case When Vl_Lancamento < 0 Then Vl_Lancamento * -1 Else 0 End)
              FROM     LanContaGerencial
              WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                       And Dt_Lancamento IS NOT NULL
              GROUP BY Cd_ContaGerencial,
                       Convert(Date, Dt_Lancamento)
              ORDER BY Cd_ContaGerencial,
                       Convert(Date, Dt_Lancamento)
      OPEN DbCursorDia

      FETCH NEXT FROM DbCursorDia INTO @Cd_ContaGerencial, @Dt_Lancamento, @Vl_Credito, @Vl_Debito
      WHILE @@FETCH_STATUS = 0
          BEGIN
              IF @Cd_ContaAnterior IS NULL Or @Cd_ContaAnterior <> @Cd_ContaGerencial
                 SET @Vl_Saldo = 0
              SET @Cd_ContaAnterior = @Cd_ContaGerencial

              INSERT INTO SaldoDiarioContaGerencial (Cd_ContaGerencial, Cd_PessoaUsuaria, Dt_Lancamento, Ic_Sincronizado, Vl_Credito, Vl_Debito, Vl_SaldoInicial, Vl_SaldoFinal)
              VALUES (@Cd_ContaGerencial, @Cd_PessoaUsuaria, @Dt_Lancamento, 0, @Vl_Credito, @Vl_Debito, @Vl_Saldo, @Vl_Saldo + @Vl_Credito - @Vl_Debito)
              SET @Vl_Saldo = @Vl_Saldo + @Vl_Credito - @Vl_Debito

              FETCH NEXT FROM DbCursorDia INTO @Cd_ContaGerencial, @Dt_Lancamento, @Vl_Credito, @Vl_Debito
          END
      CLOSE DbCursorDia
      DEALLOCATE DbCursorDia
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao atualizar o saldo diário das contas gerenciais (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- pLancamentoPontoProgramaFidelidade_AtualizaSaldo: no upgrade script holds its text; written from its callers
-- (LancamentoPontoProgramaFidelidadeDALSqlServer, after NotaSaidaBP.IncluirPontoProgramaFidelidadePorPlaca and
-- ResgateProgramaFidelidadeBP.IncluirResgateProgramaFidelidade post points, which hand on the vehicle's account): each
-- points entry of the loyalty account gets as Qt_Saldo the points balance after it (purchases add, redemptions are
-- negative), in the order they were posted. @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE pLancamentoPontoProgramaFidelidade_AtualizaSaldo
   @Cd_ContaFidelidade As integer,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   BEGIN TRY
      UPDATE LancamentoPontoProgramaFidelidade
      SET    Qt_Saldo = (SELECT Sum(IsNull(Anterior.Qt_Ponto,0))
                         FROM   LancamentoPontoProgramaFidelidade As Anterior
                         WHERE  Anterior.Cd_ContaFidelidade = @Cd_ContaFidelidade
                                And (Anterior.Hr_Lancamento < LancamentoPontoProgramaFidelidade.Hr_Lancamento
                                     Or (Anterior.Hr_Lancamento = LancamentoPontoProgramaFidelidade.Hr_Lancamento
                                         And Anterior.No_LancamentoPontoProgramaFidelidade <= LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade))),
             Ic_Sincronizado = 0
      WHERE  Cd_ContaFidelidade = @Cd_ContaFidelidade
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao atualizar o saldo de pontos da conta de fidelidade (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- MovimentoDiario_Validar: no upgrade script holds its text; written from its caller (FechamentoDiarioDALSqlServer,
-- through FechamentoDiarioBP.MovimentoDiarioValidar, before the daily closing): checks the days from @Dt_Inicial to
-- @Dt_Final for each closing asked and records what it did in AndamentoFechamentoDiario (one step per closing:
-- 1 cash, 2 fiscal, 3 management; the company's earlier steps are cleared) and each fault found in
-- ErroAndamentoFechamentoDiario under its step. Cash: every shift opened in those days is closed (situation 3 or 4)
-- and no fuel sale of those days is pending. Fiscal: every note issued in those days and not cancelled was sent
-- (status not 0 "a enviar" or 6 "NFC-e a enviar") and each item of an authorised note has its stock movement
-- (Cd_Kardex). Management: every shift of those days was checked (situation 4), which posts it to the management
-- accounts. With faults, @No_Retorno 1 and @Ds_Erro their count and the first; else 0 and ''.
CREATE PROCEDURE MovimentoDiario_Validar
   @Cd_PessoaUsuaria As integer,
   @Dt_Inicial As Date,
   @Dt_Final As Date,
   @Ic_RealizarFechamentoFiscal As bit,
   @Ic_RealizarFechamentoGerencial As bit,
   @Ic_RealizarFechamentoCaixa As bit,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   DECLARE @Ds_Periodo varchar(30)
   DECLARE @Qt_Erros integer

   BEGIN TRY
      SET @Ds_Periodo = Convert(Varchar, @Dt_Inicial, 103) + ' A ' + Convert(Varchar, @Dt_Final, 103)

      DELETE FROM ErroAndamentoFechamentoDiario WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria
      DELETE FROM AndamentoFechamentoDiario WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria

      IF @Ic_RealizarFechamentoCaixa = 1
         BEGIN
            INSERT INTO AndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, Ds_Evento)
            VALUES (@Cd_PessoaUsuaria, 1, 'VALIDAÇÃO DO FECHAMENTO DE CAIXA DE ' + @Ds_Periodo)

            INSERT INTO ErroAndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, No_Erro, Ds_Erro)
            SELECT @Cd_PessoaUsuaria, 1, ROW_NUMBER() OVER (ORDER BY Erros.Dt_Erro, Erros.Ds_Erro), Erros.Ds_Erro
            FROM   (SELECT Caixa.Dt_Abertura As Dt_Erro,
                           'CAIXA ' + Convert(Varchar, Caixa.Cd_Caixa) + ' DE ' + IsNull(Pessoa.Nm_Pessoa, Convert(Varchar, Caixa.Cd_Funcionario)) +
                           ' ABERTO EM ' + Convert(Varchar, Caixa.Dt_Abertura, 103) + ' NÃO FOI FECHADO' As Ds_Erro
                    FROM   Caixa
                           LEFT JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario
                    WHERE  Caixa.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                           And Convert(Date, Caixa.Dt_Abertura) Between @Dt_Inicial And @Dt_Final
                           And IsNull(Caixa.Cd_Situacao,1) < 3
                    UNION ALL
                    SELECT Abastecimento.Dt_Termino,
                           'ABASTECIMENTO ' + Convert(Varchar, Abastecimento.Cd_Abastecimento) + ' DO BICO ' + Convert(Varchar, IsNull(Abastecimento.Cd_Bico,0)) +
                           ' EM ' + Convert(Varchar, Abastecimento.Dt_Termino, 103) + ' ESTÁ PENDENTE'
                    FROM   Abastecimento
                    WHERE  Abastecimento.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                           And Convert(Date, Abastecimento.Dt_Termino) Between @Dt_Inicial And @Dt_Final
                           And IsNull(Abastecimento.Ic_Baixado,0) = 0
                           And IsNull(Abastecimento.Ic_Afericao,0) = 0) As Erros
         END

      IF @Ic_RealizarFechamentoFiscal = 1
         BEGIN
            INSERT INTO AndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, Ds_Evento)
            VALUES (@Cd_PessoaUsuaria, 2, 'VALIDAÇÃO DO FECHAMENTO FISCAL DE ' + @Ds_Periodo)

            INSERT INTO ErroAndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, No_Erro, Ds_Erro)
            SELECT @Cd_PessoaUsuaria, 2, ROW_NUMBER() OVER (ORDER BY Erros.Dt_Erro, Erros.Ds_Erro), Erros.Ds_Erro
            FROM   (SELECT NotaSaida.Dt_Emissao As Dt_Erro,
                           'NOTA ' + Convert(Varchar, NotaSaida.No_Nota) + ' (TIPO ' + Convert(Varchar, NotaSaida.Cd_TipoNF) + ') DE ' +
                           Convert(Varchar, NotaSaida.Dt_Emissao, 103) + ' NÃO FOI ENVIADA À SEFAZ' As Ds_Erro
                    FROM   NotaSaida
                    WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                           And Convert(Date, NotaSaida.Dt_Emissao) Between @Dt_Inicial And @Dt_Final
                           And IsNull(NotaSaida.Ic_Cancelada,0) = 0
                           And IsNull(NotaSaida.No_StatusNFe,0) IN (0,6)
                    UNION ALL
                    SELECT NotaSaida.Dt_Emissao,
                           'ITEM ' + Convert(Varchar, ItemNotaSaida.No_Item) + ' DA NOTA ' + Convert(Varchar, NotaSaida.No_Nota) + ' (TIPO ' +
                           Convert(Varchar, NotaSaida.Cd_TipoNF) + ') SEM MOVIMENTO DE ESTOQUE (KARDEX)'
                    FROM   NotaSaida
                           INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria
                                      And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF
                                      And ItemNotaSaida.No_Nota = NotaSaida.No_Nota
                    WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                           And Convert(Date, NotaSaida.Dt_Emissao) Between @Dt_Inicial And @Dt_Final
                           And IsNull(NotaSaida.Ic_Cancelada,0) = 0
                           And NotaSaida.No_StatusNFe IN (1,4,7,8)
                           And IsNull(ItemNotaSaida.Ic_Excluido,0) = 0
                           And IsNull(ItemNotaSaida.Qt_Unidade,0) > 0
                           And ItemNotaSaida.Cd_Kardex IS NULL) As Erros
         END

      IF @Ic_RealizarFechamentoGerencial = 1
         BEGIN
            INSERT INTO AndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, Ds_Evento)
            VALUES (@Cd_PessoaUsuaria, 3, 'VALIDAÇÃO DO FECHAMENTO GERENCIAL DE ' + @Ds_Periodo)

            INSERT INTO ErroAndamentoFechamentoDiario (Cd_PessoaUsuaria, No_Sequencia, No_Erro, Ds_Erro)
            SELECT @Cd_PessoaUsuaria, 3, ROW_NUMBER() OVER (ORDER BY Caixa.Dt_Abertura, Caixa.Cd_Caixa),
                   'CAIXA ' + Convert(Varchar, Caixa.Cd_Caixa) + ' DE ' + IsNull(Pessoa.Nm_Pessoa, Convert(Varchar, Caixa.Cd_Funcionario)) +
                   ' ABERTO EM ' + Convert(Varchar, Caixa.Dt_Abertura, 103) + ' NÃO FOI CONFERIDO'
            FROM   Caixa
                   LEFT JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario
            WHERE  Caixa.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                   And Convert(Date, Caixa.Dt_Abertura) Between @Dt_Inicial And @Dt_Final
                   And IsNull(Caixa.Cd_Situacao,1) < 4
         END

      SET @Qt_Erros = (SELECT Count(*) FROM ErroAndamentoFechamentoDiario WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria)
      IF @Qt_Erros > 0
         BEGIN
            SET @Ds_Erro = Left('O MOVIMENTO DE ' + @Ds_Periodo + ' TEM ' + Convert(Varchar, @Qt_Erros) + ' ERRO(S): ' +
                                (SELECT   TOP 1 Ds_Erro
                                 FROM     ErroAndamentoFechamentoDiario
                                 WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                                 ORDER BY No_Sequencia, No_Erro), 300)
            SET @No_Retorno = 1
            RETURN
         END
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao validar o movimento diário (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- MovimentoDiario_Corrigir: no upgrade script holds its text; written from its caller (FechamentoDiarioDALSqlServer,
-- through FechamentoDiarioBP.MovimentoDiarioCorrigir): mends, for the closings asked, what the validation finds and
-- the database itself can put right. Fiscal: the fuel items of the days' notes without a stock movement take their
-- fuel sale's (as the Kardex correction of KardexBP does), and the stock is calculated again from @Dt_Inicial
-- (Estoque_AtualizarEstoque). Cash: the balance of the general cash book (pLanCaixaGeral_AtualizaSaldo). Management:
-- the daily balances of the management accounts (pSaldoDiarioContaGerencial_AtualizaSaldo). Open shifts, pending fuel
-- sales and notes not sent stay for the user. @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE MovimentoDiario_Corrigir
   @Cd_PessoaUsuaria As integer,
   @Dt_Inicial As Date,
   @Dt_Final As Date,
   @Ic_RealizarFechamentoFiscal As bit,
   @Ic_RealizarFechamentoGerencial As bit,
   @Ic_RealizarFechamentoCaixa As bit,
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   BEGIN TRY
      SET @No_Retorno = 0
      SET @Ds_Erro = ''

      IF @Ic_RealizarFechamentoFiscal = 1
         BEGIN
            UPDATE ItemNotaSaida
            SET    Cd_Kardex = Abastecimento.Cd_Kardex
            FROM   ItemNotaSaida
                   INNER JOIN NotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria
                              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF
                              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota
                   INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria
                              And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento
            WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria
                   And Convert(Date, NotaSaida.Dt_Emissao) Between @Dt_Inicial And @Dt_Final
                   And ItemNotaSaida.Cd_Kardex IS NULL
                   And Abastecimento.Cd_Kardex IS NOT NULL

            EXEC Estoque_AtualizarEstoque
                 @Cd_PessoaUsuaria = @Cd_PessoaUsuaria,
                 @Dt_Inicio = @Dt_Inicial,
                 @No_Retorno = @No_Retorno OUTPUT,
                 @Ds_Erro = @Ds_Erro OUTPUT
            IF @No_Retorno > 0 RETURN
         END

      IF @Ic_RealizarFechamentoCaixa = 1
         BEGIN
            EXEC pLanCaixaGeral_AtualizaSaldo
                 @Cd_PessoaUsuaria = @Cd_PessoaUsuaria,
                 @No_Retorno = @No_Retorno OUTPUT,
                 @Ds_Erro = @Ds_Erro OUTPUT
            IF @No_Retorno > 0 RETURN
         END

      IF @Ic_RealizarFechamentoGerencial = 1
         BEGIN
            EXEC pSaldoDiarioContaGerencial_AtualizaSaldo
                 @Cd_PessoaUsuaria = @Cd_PessoaUsuaria,
                 @No_Retorno = @No_Retorno OUTPUT,
                 @Ds_Erro = @Ds_Erro OUTPUT
            IF @No_Retorno > 0 RETURN
         END
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao corrigir o movimento diário (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
-- ProcAssociaRecebimentoAVenda: no upgrade script holds its text; written from its callers (the Controlador's
-- ArquivoEDIDALSQLServer, through ArquivoEDIBP.AssociarRecebimentoAVenda and ExtratoEDIBP.AssociarRecebimentoAVenda,
-- "associação de resumo de venda com o recebimento"): every receipt summary of the card statements (ResumoDeVendaEDI
-- type 2) that has no sale receipts yet takes copies of those of its sale summary (type 1), matched as the import of a
-- file matches them (ArquivoEDIDALSQL, comprovantes gerados de vendas), now across every file, so a receipt imported
-- before its sale gets them too. Each copy takes the receipt summary's ids and date and IcGeradoDaVenda 1.
-- @No_Retorno 0 and @Ds_Erro '' on success, 1 and the message on failure.
CREATE PROCEDURE ProcAssociaRecebimentoAVenda
   @No_Retorno as integer OUTPUT,
   @Ds_Erro as Varchar(300) OUTPUT
AS
   BEGIN TRY
      INSERT INTO ComprovanteDeVendaEDI (IdAdministradoraCartao, NoEstabelecimento, IdArquivoEDI, IdResumoDeVenda, IdComprovanteVenda,
                                         DtComprovanteVenda, DsNumeroCartao, IdMotivoRejeicao, DsComprovanteVenda, DsAutorizacao, IdTipoCaptura,
                                         VlComprovanteVenda, VlGorjeta, VlDesconto, VlLiquido, DsTerminal, VlComissao, IcGeradoDaVenda)
      SELECT ResumoRecebimento.IdAdministradoraCartao,
             ResumoRecebimento.NoEstabelecimento,
             ResumoRecebimento.IdArquivoEDI,
             ResumoRecebimento.IdResumoDeVenda,
             (SELECT IsNull(Max(IdComprovanteVenda),0) FROM ComprovanteDeVendaEDI) +
                ROW_NUMBER() OVER (ORDER BY ResumoRecebimento.IdResumoDeVenda, ComprovanteDeVendaEDI.IdComprovanteVenda),
             ResumoRecebimento.DtResumoVenda,
             ComprovanteDeVendaEDI.DsNumeroCartao,
             ComprovanteDeVendaEDI.IdMotivoRejeicao,
             ComprovanteDeVendaEDI.DsComprovanteVenda,
             ComprovanteDeVendaEDI.DsAutorizacao,
             ComprovanteDeVendaEDI.IdTipoCaptura,
             ComprovanteDeVendaEDI.VlComprovanteVenda,
             ComprovanteDeVendaEDI.VlGorjeta,
             ComprovanteDeVendaEDI.VlDesconto,
             ComprovanteDeVendaEDI.VlLiquido,
             ComprovanteDeVendaEDI.DsTerminal,
             ComprovanteDeVendaEDI.VlComissao,
             1
      FROM   ResumoDeVendaEDI As ResumoRecebimento
             INNER JOIN ResumoDeVendaEDI As ResumoDaVenda ON ResumoDaVenda.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao
                        And ResumoDaVenda.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento
                        And ResumoDaVenda.NoResumoDeVenda = ResumoRecebimento.NoResumoDeVenda
                        And ResumoDaVenda.NoBanco = ResumoRecebimento.NoBanco
                        And ResumoDaVenda.NoAgencia = ResumoRecebimento.NoAgencia
                        And ResumoDaVenda.NoConta = ResumoRecebimento.NoConta
                        And ResumoDaVenda.QtComprovanteVendaAceito = ResumoRecebimento.QtComprovanteVendaAceito
                        And ResumoDaVenda.QtComprovanteVendaRejeitado = ResumoRecebimento.QtComprovanteVendaRejeitado
                        And ResumoDaVenda.VlBruto = ResumoRecebimento.VlBruto
                        And ResumoDaVenda.VlLiquido = ResumoRecebimento.VlLiquido
                        And ResumoDaVenda.IdBandeira = ResumoRecebimento.IdBandeira
                        And ResumoDaVenda.NoParcela = ResumoRecebimento.NoParcela
                        And ResumoDaVenda.QtParcela = ResumoRecebimento.QtParcela
                        And ResumoDaVenda.NoTipoResumoVenda = 1
             INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoDaVenda.IdAdministradoraCartao
                        And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoDaVenda.NoEstabelecimento
                        And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoDaVenda.IdArquivoEDI
                        And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDaVenda.IdResumoDeVenda
      WHERE  ResumoRecebimento.NoTipoResumoVenda = 2
             And Not Exists(SELECT *
                            FROM   ComprovanteDeVendaEDI As ComprovanteRecebimento
                            WHERE  ComprovanteRecebimento.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao
                                   And ComprovanteRecebimento.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento
                                   And ComprovanteRecebimento.IdArquivoEDI = ResumoRecebimento.IdArquivoEDI
                                   And ComprovanteRecebimento.IdResumoDeVenda = ResumoRecebimento.IdResumoDeVenda)
   END TRY
   BEGIN CATCH
      SET @Ds_Erro = 'Erro ao associar os recebimentos às vendas (' + ERROR_MESSAGE() + ')'
      SET @No_Retorno = 1
      RETURN
   END CATCH

   SET @Ds_Erro = ''
   SET @No_Retorno = 0
GO
