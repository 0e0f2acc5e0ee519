-- The xmlNFe database: the hosted copy of the authorised XML of the notes and of their events, which
-- 007_BriviLioValorCTe and 008_BriviLioValorNFe reach through the setting DsConexaoXmlNFe (Util.ObterConxao).
-- Columns from what the code writes and reads:
--   Nfe        TNfeProc.SalvarBancoHospedadoBriviLio, TConsReciCTe/cteProc (write); PDF DANFe, DANFENFCe, TNfeProc.Ler... (read)
--   EventoNfe  TEnvEvento.SalvarCCeBanco (NoTipo 1), TRetEnvEvento.SalvarCCeBanco (2), TProcEvento.SalvarNoBanco (tpEvento),
--              007's CteEnviar (1 and 2) (write); PDF CartaDeCorrecao of 007 and 008 (read NoTipo 2)
-- DsChave is the access key (44 digits; 007 keys the CT-e by its Id with "CTe" taken out).

CREATE DATABASE xmlNFe
GO
USE xmlNFe
GO

CREATE TABLE Nfe (
    DsChave varchar(50) NOT NULL,
    DsCnpjEmitente varchar(14) NULL,
    DsCnpjOuCPFDestinatario varchar(20) NULL,
    DsXML varbinary(max) NULL,
    CdTipoNF int NULL,
    DtEmissao datetime NULL,
    PRIMARY KEY (DsChave)
);

CREATE TABLE EventoNfe (
    DsChave varchar(50) NOT NULL,
    NoTipo int NOT NULL,
    DsCnpjEmitente varchar(14) NULL,
    DsCnpjOuCPFDestinatario varchar(20) NULL,
    DsXML varbinary(max) NULL,
    PRIMARY KEY (DsChave, NoTipo)
);
