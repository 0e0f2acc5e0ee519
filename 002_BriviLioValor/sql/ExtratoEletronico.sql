-- The ExtratoEletronico database: the card networks' electronic statements (files, sales summaries and
-- their instalments, sale slips and theirs, adjustments), which the station reaches through the
-- controller "ServidorBriviLio38" (004 FabricaDeDados.DsConexaoBDBriviLio, setting DSCONEXAOBDEXTRATOELETRONICO).
-- Columns from what the code reads (the program that fills these tables from the networks' EDI files is
-- not part of this repository):
--   adquirente, identificacao_estabelecimento, estabelecimento  AdministradoraCartaoEDIDALSQL._consultarSQLSelect
--   bandeira                                                    BandeiraEDIDALSQL._consultarSQLSelect
--   arquivo_ee ... motivo_rejeicao                              ArquivoEDIDALSQL._obterBDEe38* (summaries, slips, adjustments)
--   Usuario, GrupoUsuario                                       the sign-in of ArquivoEDIBP (Contexto._obterUsuario): the
--                                                               system user USUARIOSISTEMA / SENHAUSUARIOSISTEMA
-- A summary (resumo_ee) belongs to a file of its acquirer and to the establishment whose code it carries;
-- each of its instalments (parcela_resumo_ee) is a statement line, with the slips' instalments of the same number.

CREATE DATABASE ExtratoEletronico
GO
USE ExtratoEletronico
GO

CREATE TABLE adquirente (
    id_adquirente int NOT NULL,
    nm_adquirente varchar(25) NULL,
    ds_dominio_email varchar(255) NULL,
    ds_raiz_caminho_arquivo_ee varchar(max) NULL,
    ds_raiz_caminho_historico_arquivo_ee varchar(max) NULL,
    PRIMARY KEY (id_adquirente)
);

CREATE TABLE estabelecimento (
    id_estabelecimento int NOT NULL,
    nm_estabelecimento varchar(150) NULL,
    no_cnpj_estabelecimento varchar(20) NULL,
    PRIMARY KEY (id_estabelecimento)
);

CREATE TABLE identificacao_estabelecimento (
    id_adquirente int NOT NULL,
    no_codigo_estabelecimento int NOT NULL,
    id_estabelecimento int NOT NULL,
    PRIMARY KEY (id_adquirente, no_codigo_estabelecimento)
);

CREATE TABLE bandeira (
    id_bandeira int NOT NULL,
    nm_bandeira varchar(25) NULL,
    PRIMARY KEY (id_bandeira)
);

CREATE TABLE arquivo_ee (
    id_arquivo_ee int NOT NULL,
    id_adquirente int NOT NULL,
    no_sequencia_arquivo int NULL,
    dt_emissao datetime NULL,
    PRIMARY KEY (id_arquivo_ee)
);

CREATE TABLE resumo_ee (
    id_resumo_ee int NOT NULL,
    id_arquivo_ee int NOT NULL,
    no_codigo_estabelecimento int NOT NULL,
    id_bandeira int NULL,
    no_resumo_venda int NULL,
    no_tipo_resumo_venda int NULL,
    dt_resumo_ee datetime NULL,
    dt_captura datetime NULL,
    dt_credito datetime NULL,
    no_banco int NULL,
    no_agencia int NULL,
    no_conta bigint NULL,
    qt_comprovante_aceito int NULL,
    qt_comprovante_rejeitado int NULL,
    vl_bruto decimal(18,4) NULL,
    vl_rejeitado decimal(18,4) NULL,
    vl_desconto decimal(18,4) NULL,
    vl_liquido decimal(18,4) NULL,
    vl_taxa_servico decimal(18,4) NULL,
    vl_gorjeta decimal(18,4) NULL,
    ic_duplicado bit NULL,
    PRIMARY KEY (id_resumo_ee)
);

CREATE TABLE parcela_resumo_ee (
    id_parcela_resumo_ee int NOT NULL,
    id_resumo_ee int NOT NULL,
    no_parcela int NOT NULL,
    dt_credito_parcela date NULL,
    vl_parcela decimal(18,4) NULL,
    vl_desconto decimal(18,4) NULL,
    vl_liquido decimal(18,4) NULL,
    PRIMARY KEY (id_parcela_resumo_ee)
);

CREATE TABLE tipo_captura_ee (
    id_tipo_captura_ee int NOT NULL,
    DsTipoCaptura varchar(20) NULL,
    PRIMARY KEY (id_tipo_captura_ee)
);

CREATE TABLE motivo_rejeicao (
    id_motivo_rejeicao int NOT NULL,
    ds_motivo_rejeicao varchar(500) NULL,
    PRIMARY KEY (id_motivo_rejeicao)
);

CREATE TABLE comprovante_ee (
    id_comprovante_ee int NOT NULL,
    id_resumo_ee int NOT NULL,
    ds_comprovante varchar(255) NULL,
    ds_autorizacao varchar(20) NULL,
    ds_numero_cartao varchar(20) NULL,
    ds_terminal varchar(8) NULL,
    dt_comprovante_ee datetime NULL,
    id_tipo_captura_ee int NULL,
    id_motivo_rejeicao int NULL,
    vl_comissao decimal(18,4) NULL,
    PRIMARY KEY (id_comprovante_ee)
);

CREATE TABLE parcela_comprovante_ee (
    id_parcela_comprovante_ee int NOT NULL,
    id_comprovante_ee int NOT NULL,
    no_parcela int NOT NULL,
    vl_parcela decimal(18,4) NULL,
    vl_desconto decimal(18,4) NULL,
    vl_liquido decimal(18,4) NULL,
    PRIMARY KEY (id_parcela_comprovante_ee)
);

CREATE TABLE tipo_ajuste_ee (
    id_tipo_ajuste_ee int NOT NULL,
    ds_tipo_ajuste_ee varchar(255) NULL,
    PRIMARY KEY (id_tipo_ajuste_ee)
);

CREATE TABLE ajuste_ee (
    id_ajuste_ee int NOT NULL,
    id_resumo_ee int NOT NULL,
    id_tipo_ajuste_ee int NULL,
    no_tipo_ajuste_ee int NULL,
    ds_numero_documento varchar(20) NULL,
    vl_ajuste_ee decimal(18,4) NULL,
    dt_solicitacao_cancelamento datetime NULL,
    ds_numero_cartao varchar(20) NULL,
    no_resumo_ee_original int NULL,
    ds_comprovante_ee_original varchar(255) NULL,
    dt_transacao_original datetime NULL,
    ds_terminal varchar(8) NULL,
    dt_pagamento_original datetime NULL,
    PRIMARY KEY (id_ajuste_ee)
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

CREATE TABLE Usuario (
    IdUsuario int NOT NULL,
    NmUsuario varchar(20) NULL,
    DsHashSenha varchar(32) NULL,
    IdGrupoUsuario int NULL,
    PRIMARY KEY (IdUsuario)
);
