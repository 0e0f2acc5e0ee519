' Builds the SQL Server scripts for several database-structure upgrade steps as plain text. Each
' shared function fills a StringBuilder line by line and returns the whole script without running
' it. The steps turn shared lookup tables (payment terms, receipt types, card brands) into
' per-company tables keyed by Cd_PessoaUsuaria. Missing codes are first copied to every company in
' EmpresaUsuaria, and only then are composite primary keys and foreign keys added. The 1408 part 7
' function returns a SELECT whose rows are DROP CONSTRAINT command texts, and the last two
' functions write version numbers into Parametro.
Imports System.Data.SqlClient

Partial Friend Class ParametroDALSQL

#Region "ObterComando"
#Region "ObterComandoAtualizarEstruturaDoBanco"

	''' <summary>
	''' Retorna o script SQL para atualizar a estrutura do banco de dados para 
	''' atender a versão 1407, parte 6.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6Sql() As String

		' Statements are separated only by blank lines, with no GO between them, so the caller
		' receives the whole step as one string. AppendLine ends every fragment with a line break,
		' which keeps keywords on adjacent lines from running together.
		Dim sql As New Text.StringBuilder()

		' No column list is given, so the select list below must match ConPag's column order and
		' count exactly. A column added to ConPag but not added here makes this insert fail.
		sql.AppendLine("INSERT INTO ConPag")
		' The target company's code replaces the source row's Cd_PessoaUsuaria, and every other
		' value is copied unchanged from the source row.
		sql.AppendLine("SELECT EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("      ,ConPag.Cd_ConPag")
		sql.AppendLine("      ,ConPag.No_TipoFaturamento")
		sql.AppendLine("      ,ConPag.Qt_A1")
		sql.AppendLine("      ,ConPag.Qt_A2")
		sql.AppendLine("      ,ConPag.Qt_A3")
		sql.AppendLine("      ,ConPag.Qt_A4")
		sql.AppendLine("      ,ConPag.Qt_A5")
		sql.AppendLine("      ,ConPag.Qt_De1")
		sql.AppendLine("      ,ConPag.Qt_De2")
		sql.AppendLine("      ,ConPag.Qt_De3")
		sql.AppendLine("      ,ConPag.Qt_De4")
		sql.AppendLine("      ,ConPag.Qt_De5")
		sql.AppendLine("      ,ConPag.Qt_Fechamento1")
		sql.AppendLine("      ,ConPag.Qt_Fechamento2")
		sql.AppendLine("      ,ConPag.Qt_Fechamento3")
		sql.AppendLine("      ,ConPag.Qt_Fechamento4")
		sql.AppendLine("      ,ConPag.Qt_Fechamento5")
		sql.AppendLine("      ,ConPag.Qt_Pagamento1")
		sql.AppendLine("      ,ConPag.Qt_Pagamento2")
		sql.AppendLine("      ,ConPag.Qt_Pagamento3")
		sql.AppendLine("      ,ConPag.Qt_Pagamento4")
		sql.AppendLine("      ,ConPag.Qt_Pagamento5")
		sql.AppendLine("      ,ConPag.Qt_DiasPrazo")
		sql.AppendLine("      ,ConPag.Ic_Sincronizado")
		sql.AppendLine("      ,ConPag.No_Atualizacao")
		sql.AppendLine("      ,ConPag.No_BDFezAtualizacao")
		' This cross join pairs every ConPag row with every company. Example: with 3 companies
		' where only one has codes 1 and 2, each of the other two receives both, so 4 rows are
		' inserted. If two companies already share code 1, a third company lacking it gets one
		' code-1 row, copied from the source with the lowest Cd_PessoaUsuaria.
		sql.AppendLine("FROM   ConPag,EmpresaUsuaria")
		' Skips any pair where the target company already has that payment-term code, so existing
		' per-company rows are never overwritten and a second run inserts nothing.
		sql.AppendLine("WHERE  Not Exists(SELECT A.* ")
		sql.AppendLine("                  FROM   Conpag As A")
		sql.AppendLine("				  WHERE  A.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("				         And A.Cd_ConPag = ConPag.Cd_ConPag)")
		' Without this condition, a code held by k companies would be offered k times to each
		' company lacking it. Example: code 1 is held by companies 10 and 20, and company 30 lacks
		' it; without the MIN filter, company 30 would receive two (30, 1) rows.
		sql.AppendLine("       And ConPag.Cd_PessoaUsuaria = (SELECT MIN(B.Cd_PessoaUsuaria) FROM ConPag As B WHERE B.Cd_ConPag = ConPag.Cd_ConPag)")
		sql.AppendLine("")
		' Code 0 is moved to code 1 before the foreign key from ProgramaFidelidadeAdministradora
		' to ConPag(Cd_PessoaUsuaria, Cd_ConPag) is added further down. That key is created with
		' checking of existing rows, so every remaining (company, code) pair must be present in
		' ConPag by then.
		sql.AppendLine("UpDate ProgramaFidelidadeAdministradora")
		sql.AppendLine("Set   Cd_ConPag = 1")
		sql.AppendLine("Where  Cd_ConPag = 0")
		sql.AppendLine("")
		' Unlike the ConPag insert, this one names its columns, so this list and the select list
		' must stay in the same order. Columns left unnamed take their defaults.
		sql.AppendLine("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria,Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,")
		sql.AppendLine("                             Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo,Fl_AceitarDataFutura,Fl_AceitarDataAtual,")
		sql.AppendLine("						 	 Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,")
		sql.AppendLine("							 Fl_SomarNoFaturamento,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,")
		sql.AppendLine("							 Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,")
		sql.AppendLine("							 No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado,Ds_CadastroECF,Cd_BandeiraCartao,")
		sql.AppendLine("							 Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,Ic_PermitirSomenteUmCombustivelPorCupom,")
		sql.AppendLine("							 Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS)")
		' Distinct drops only rows identical in every column. Two source companies holding the
		' same Cd_TipoRecebimento with different settings are therefore narrowed to the one with
		' the lowest Cd_PessoaUsuaria, so each target company gets one row.
		sql.AppendLine("SELECT   Distinct")
		sql.AppendLine("         EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("        ,TipoRecebimento.Cd_TipoRecebimento")
		sql.AppendLine("        ,TipoRecebimento.Nm_TipoRecebimento")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigCmc7")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigBanco")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigAgencia")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigConta")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigNumero")
		sql.AppendLine("        ,TipoRecebimento.Fl_DigOperacao")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarValorNegativo")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarValorPositivo")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarDataFutura")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarDataAtual")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarDataPassada")
		sql.AppendLine("        ,TipoRecebimento.Fl_AceitarDuplicidade")
		sql.AppendLine("        ,TipoRecebimento.Fl_AvisarParaAnotaNumero")
		sql.AppendLine("        ,TipoRecebimento.Fl_DisCobranca")
		sql.AppendLine("        ,TipoRecebimento.Fl_DisParaSuprimento")
		sql.AppendLine("        ,TipoRecebimento.Fl_eCheque")
		sql.AppendLine("        ,TipoRecebimento.Fl_SomarNoFaturamento")
		sql.AppendLine("        ,TipoRecebimento.Nm_Mensagem")
		sql.AppendLine("        ,TipoRecebimento.No_TipoPagamento")
		sql.AppendLine("        ,TipoRecebimento.No_TipoVencimento")
		sql.AppendLine("        ,TipoRecebimento.Fl_PermitirTrocoNaVenda")
		sql.AppendLine("        ,TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra")
		sql.AppendLine("        ,TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento")
		sql.AppendLine("        ,TipoRecebimento.Fl_eCartaFrete")
		sql.AppendLine("        ,TipoRecebimento.Fl_eValeTrocoCartaFrete")
		sql.AppendLine("        ,TipoRecebimento.Fl_eChequeTroco")
		sql.AppendLine("        ,TipoRecebimento.Fl_PermitidoTroco")
		sql.AppendLine("        ,TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos")
		sql.AppendLine("        ,TipoRecebimento.Fl_eTransferenciaBanco")
		sql.AppendLine("        ,TipoRecebimento.Fl_eChequeTrocoRetornado")
		sql.AppendLine("        ,TipoRecebimento.Ds_CadastroECF")
		sql.AppendLine("        ,TipoRecebimento.Cd_BandeiraCartao")
		sql.AppendLine("        ,TipoRecebimento.Cd_GrupoTipoRecebimento")
		sql.AppendLine("        ,TipoRecebimento.Ic_EHaverEmitido")
		sql.AppendLine("        ,TipoRecebimento.Ic_EHaverRecebido")
		sql.AppendLine("        ,TipoRecebimento.Ic_eGeradoDeTefOuTecban")
		sql.AppendLine("        ,TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom")
		sql.AppendLine("        ,TipoRecebimento.Ic_EResgateFidelidade")
		sql.AppendLine("        ,TipoRecebimento.Cd_AdministradoraFidelidade")
		sql.AppendLine("        ,TipoRecebimento.No_FormaPagamentoNfe")
		sql.AppendLine("        ,TipoRecebimento.No_TipoIntegracaoRecebimento")
		sql.AppendLine("        ,TipoRecebimento.Cd_ModoAutorizacaoRecebimento")
		sql.AppendLine("        ,TipoRecebimento.Ic_AceitoPOS")
		sql.AppendLine("FROM     TipoRecebimento, EmpresaUsuaria")
		' Same rule as for ConPag: a (company, receipt type) pair that already exists is left as
		' it is.
		sql.AppendLine("WHERE    Not Exists(SELECT * ")
		sql.AppendLine("                    FROM   TipoRecebimento As A")
		sql.AppendLine("					WHERE  A.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("					       And A.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento)")
		sql.AppendLine("         And TipoRecebimento.Cd_PessoaUsuaria = (SELECT MIN(B.Cd_PessoaUsuaria) FROM TipoRecebimento As B WHERE B.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento)")
		' Orders the inserted rows by receipt type code and then by company; it does not change
		' which rows are inserted.
		sql.AppendLine("ORDER BY 2,1")
		sql.AppendLine("")
		' Added only after the copy. The key needs each (company, code) pair to be unique and
		' non-null, which holds when the lowest source company owns one row per code. Every later
		' foreign key to TipoRecebimento(Cd_PessoaUsuaria, Cd_TipoRecebimento) needs this key to
		' exist first.
		sql.AppendLine("ALTER TABLE TipoRecebimento")
		sql.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_TipoRecebimento ASC)")
		sql.AppendLine("")
		' These foreign keys come after the ConPag and TipoRecebimento copies so that rows of
		' every company can find their referenced pair. WITH CHECK makes SQL Server validate the
		' rows already present when the key is created.
		sql.AppendLine("ALTER TABLE BandeiraCartao With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ContaGerencialAFaturar) REFERENCES ContaGerencial(Cd_PessoaUsuaria,Cd_ContaGerencial)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE BandeiraCartao With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ConPag) REFERENCES ConPag(Cd_PessoaUsuaria,Cd_ConPag)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE BandeiraCartao With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_AdministradoraCartao) REFERENCES AdministradoraCartao(Cd_AdministradoraCartao)")
		sql.AppendLine("")
		' A key added without WITH also gets its existing rows checked, since that is the SQL
		' Server default for a new constraint.
		sql.AppendLine("ALTER TABLE ParametroBoleto")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ParametroBoleto")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimentoBaixaBoleto) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ParametroRecebimentoTEF")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ParametroRecebimentoTEF")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ConPag) REFERENCES ConPag(Cd_PessoaUsuaria,Cd_ConPag)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Recebimento With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_SequencialCartaFrete) REFERENCES CartaFrete(Cd_PessoaUsuaria,Cd_SequencialCartaFrete)")
		sql.AppendLine("")
		' WITH NOCHECK creates this key without validating the Recebimento rows already stored.
		' Only rows inserted or updated afterwards must match an existing TipoRecebimento pair.
		sql.AppendLine("ALTER TABLE Recebimento With NOCHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Recebimento With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_LanCcBancaria) REFERENCES ChequeTroco(Cd_PessoaUsuaria,No_LanCcBancaria)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Recebimento With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_LancamentoCaixaGeral) REFERENCES LanCaixaGeral(Cd_PessoaUsuaria,No_LancamentoCaixaGeral)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Recebimento")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ContaAReceber) REFERENCES ContaAReceber(Cd_PessoaUsuaria,Cd_ContaAReceber)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Recebimento")
		' Cd_CaixaOrigem refers to Caixa by that single column, with no company column, unlike the
		' other Recebimento keys in this script.
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_CaixaOrigem) REFERENCES Caixa(Cd_Caixa)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Sangria With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE Sangria With CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_Impressora) REFERENCES ECF(Cd_PessoaUsuaria,No_Impressora)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE TipoRecebimentoAceitoEmTipoVenda")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE TipoRecebimentoIntegracao")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE TransacaoPosSitef")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE TransacaoPosSitef")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoRecebimento) REFERENCES TipoRecebimento(Cd_PessoaUsuaria,Cd_TipoRecebimento)")
		sql.AppendLine("")

		Return sql.ToString()

	End Function

#End Region
#Region "_ObterComandoExcluirTabelaParaVersao1408Parte7Sql"

	''' <summary>
	''' Retorna o script SQL para excluir tabelas para atualização do banco de dados para 
	''' atender a versão 1408, parte 7.
	''' </summary>
	Friend Shared Function _ObterComandoExcluirTabelaParaVersao1408Parte7Sql() As String

		' Builds a query, not a change. Each returned row carries in DsComando the text of one
		' ALTER TABLE ... DROP CONSTRAINT command, and nothing is dropped until that text is
		' executed.
		Dim sql As New Text.StringBuilder

		sql.AppendLine("--Incluir Cd_PessoaUsuaria em BandeiraCartão")
		' Lists every foreign key, in any table, whose referenced table is BandeiraCartao. The
		' table name is taken from sys.all_objects without a schema prefix.
		sql.AppendLine("Select 'ALTER TABLE ' + Tabela.name + ' DROP CONSTRAINT ' + ChaveEstrangeira.name As DsComando")
		sql.AppendLine("From   sys.foreign_keys As ChaveEstrangeira")
		sql.AppendLine("       INNER JOIN sys.all_objects As Tabela ON Tabela.object_id = ChaveEstrangeira.parent_object_id")
		sql.AppendLine("WHERE  OBJECT_NAME(ChaveEstrangeira.referenced_object_id) ='BandeiraCartao'")
		sql.AppendLine("")
		' UNION ALL appends the primary-key command to the foreign-key ones. The referencing
		' foreign keys have to be dropped before this primary key, because SQL Server rejects
		' dropping a key that a foreign key still references.
		sql.AppendLine("UNION ALL")
		sql.AppendLine("")
		' Yields at most one row, since a table has at most one primary key. If dbo.BandeiraCartao
		' has none, only foreign-key rows come back, and an empty result means there is nothing to
		' drop.
		sql.AppendLine("Select 'ALTER TABLE ' + TABLE_NAME + ' DROP CONSTRAINT ' + CONSTRAINT_NAME As DsComando")
		sql.AppendLine("From   INFORMATION_SCHEMA.TABLE_CONSTRAINTS ")
		sql.AppendLine("Where  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'BandeiraCartao' ")
		sql.AppendLine("       And TABLE_SCHEMA ='dbo'")
		sql.AppendLine("")

		Return sql.ToString()

	End Function

#End Region

#Region "_ObterComandoAtualizarEstruturaDoBanco"

	''' <summary>
	''' Retorna o script SQL para atualizar a estrutura do banco de dados para atender a versão 1408, parte 8.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8SQL() As String

		' The primary key added below can be created only if BandeiraCartao has no primary key at
		' that moment, which is the constraint the part 7 query's commands remove.
		Dim sql As New Text.StringBuilder

		' DROP INDEX raises an error if no index named ClusterBandeiraCartao exists on the table.
		' ONLINE = OFF performs the drop as an offline operation.
		sql.AppendLine("DROP INDEX ClusterBandeiraCartao ON BandeiraCartao WITH ( ONLINE = OFF )")
		sql.AppendLine("")
		' Unlike TipoRecebimento, this key is added before the copy, so the insert below is itself
		' checked. A duplicate (company, brand) pair would make the insert fail rather than the
		' key creation.
		sql.AppendLine("ALTER TABLE BandeiraCartao")
		sql.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_BandeiraCartao ASC)")
		sql.AppendLine("")

		sql.AppendLine("INSERT INTO BandeiraCartao (Cd_PessoaUsuaria,Cd_BandeiraCartao,Cd_AdministradoraCartao,Nm_BandeiraCartao,Cd_ConPag,Tx_Administracao,")
		sql.AppendLine("                            No_TipoBandeiraCartao,Qt_PrazoRecebimento,Qt_Parcelas,Ic_Sincronizado,No_Atualizacao,No_BDFezAtualizacao,")
		sql.AppendLine("                            Cd_ContaGerencialAFaturar,No_TipoBandeiraNfe)")
		sql.AppendLine("SELECT   Distinct")
		sql.AppendLine("         EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("        ,BandeiraCartao.Cd_BandeiraCartao")
		sql.AppendLine("        ,BandeiraCartao.Cd_AdministradoraCartao")
		sql.AppendLine("        ,BandeiraCartao.Nm_BandeiraCartao")
		sql.AppendLine("        ,BandeiraCartao.Cd_ConPag")
		sql.AppendLine("        ,BandeiraCartao.Tx_Administracao")
		sql.AppendLine("        ,BandeiraCartao.No_TipoBandeiraCartao")
		sql.AppendLine("        ,BandeiraCartao.Qt_PrazoRecebimento")
		sql.AppendLine("        ,BandeiraCartao.Qt_Parcelas")
		sql.AppendLine("        ,BandeiraCartao.Ic_Sincronizado")
		sql.AppendLine("        ,BandeiraCartao.No_Atualizacao")
		sql.AppendLine("        ,BandeiraCartao.No_BDFezAtualizacao")
		sql.AppendLine("        ,BandeiraCartao.Cd_ContaGerencialAFaturar")
		sql.AppendLine("        ,BandeiraCartao.No_TipoBandeiraNfe")
		sql.AppendLine("FROM     BandeiraCartao,EmpresaUsuaria")
		sql.AppendLine("WHERE    Not Exists(SELECT * ")
		sql.AppendLine("                    FROM   BandeiraCartao As A")
		sql.AppendLine("					WHERE  A.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
		sql.AppendLine("					       And A.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao)")
		' The key above already forbids two rows of one brand in one company, so the lowest
		' company has exactly one row per brand. Each target company therefore gets exactly one
		' copy. Example: brand 5 is held by companies 1 and 2; company 3 receives company 1's row
		' only.
		sql.AppendLine("         And BandeiraCartao.Cd_PessoaUsuaria = (SELECT MIN(B.Cd_PessoaUsuaria) FROM BandeiraCartao As B WHERE B.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao)")
		sql.AppendLine("ORDER BY 2,1")
		sql.AppendLine("")
		' The keys from here on that point to BandeiraCartao(Cd_PessoaUsuaria, Cd_BandeiraCartao)
		' depend on the composite key added at the top and on the copy having filled every
		' company.
		sql.AppendLine("ALTER TABLE BandeiraCartaoContratoEDI")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_AdministradoraCartaoEDI,Cd_BandeiraCartaoEDI) REFERENCES ContratoEDI(Cd_PessoaUsuaria,Cd_AdministradoraCartaoEDI,Cd_BandeiraCartaoEDI)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE BandeiraCartaoContratoEDI")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE FechamentoCartaoBandeira")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE MovimentoDiarioRecebivelCartao")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE RecebivelCartao")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE RecebivelCartao")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_VendaCartao) REFERENCES VendaCartao(Cd_PessoaUsuaria,Cd_VendaCartao)")
		sql.AppendLine("")
		' TipoRecebimento.Cd_BandeiraCartao must now name a brand of the same company. The copy
		' above gives every company each brand code that any company had.
		sql.AppendLine("ALTER TABLE TipoRecebimento WITH CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")
		sql.AppendLine("")
		sql.AppendLine("ALTER TABLE VendaCartao WITH CHECK ")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_BandeiraCartao) REFERENCES BandeiraCartao(Cd_PessoaUsuaria,Cd_BandeiraCartao)")

		Return sql.ToString()

	End Function

#End Region

#Region "_ObterComandoAtualizarEstruturaDoBanco"

	''' <summary>
	''' Records 1408 as the database version and as the minimum version accepted for the three
	''' client programs. The UPDATE has no WHERE, so every Parametro row receives these values.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1408Sql() As String

		Dim sql As New Text.StringBuilder()

		sql.AppendLine("UPDATE Parametro")
		sql.AppendLine("SET    No_VersaoBD = 1408")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial = 1408")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1408")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaPDV = 1408")
		sql.AppendLine("")
	
		Return sql.ToString()

	End Function

#End Region

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1411Sql"


	''' <summary>
	''' Adds the nullable Ds_Pedido column to NotaSaida only when INFORMATION_SCHEMA.COLUMNS does
	''' not already list it, so running the script again does not fail on a duplicate column. It
	''' then raises the three minimum client versions to 1411.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1411Sql() As String

		Dim sql As New Text.StringBuilder()

		' Without BEGIN/END, the If governs only the single ALTER TABLE statement that follows it.
		' The UPDATE after the blank line runs in every case.
		sql.AppendLine("If Not Exists (Select *")
		sql.AppendLine("               From   INFORMATION_SCHEMA.COLUMNS")
		sql.AppendLine("			   Where  Table_Name = 'NotaSaida'")
		sql.AppendLine("			          And COLUMN_NAME = 'Ds_Pedido')")
		sql.AppendLine("Alter Table NotaSaida")
		sql.AppendLine("Add Ds_Pedido Varchar(30) NULL")
		sql.AppendLine("")
		' Only the three minimum-version columns are set here; unlike the 1408 script, No_VersaoBD
		' is not part of this UPDATE.
		sql.AppendLine("UPDATE Parametro")
		sql.AppendLine("SET    No_VersaoMinimaPermitidaRetGerencial = 1411")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1411")
		sql.AppendLine("      ,No_VersaoMinimaPermitidaPDV = 1411")
		sql.AppendLine("")

		Return sql.ToString()

	End Function


#End Region

#End Region

End Class
