' Builds the T-SQL text for the database structure upgrades to versions 1490 and 1491. Each shared
' function fills its own StringBuilder line by line, puts a blank line between statements and
' returns the whole text without running it. No state is shared between the functions. Most
' statements sit behind IF [NOT] EXISTS checks, so running them again leaves existing rows and
' columns alone; the ParametroPortalCliente creation in the first 1491 part has no such check. The
' second 1491 part inserts Relatorio rows by position, so it depends on the columns left by the
' 1490 step and the first 1491 part and must run after both.
Imports System.Text

Partial Friend Class ParametroDALSQL

  ''' <summary>
  ''' Returns the 1490 step. It adds the TipoRecebimento rows with codes 195 through 200, fills in
  ''' missing Cd_PessoaUsuaria values in LancamentoPontoProgramaFidelidade, and adds two
  ''' filter-description columns to Relatorio.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1SQL() As String
    Dim sql As New StringBuilder

    ' The guard checks only Cd_TipoRecebimento. If a row with code 195 already exists, it is kept
    ' exactly as it is, even when its other columns differ from the values below.
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 195)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    ' The insert lists 50 columns, and each VALUES line must give exactly 50 values in the same
    ' order. Adding or removing a column here therefore means editing all six blocks in step.
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("            ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("            ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("            ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("            ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("            ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("            ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    ' Worked mapping for code 195: the tenth value, 1, goes to Fl_AceitarValorPositivo. 'SAGE' at
    ' position 33 goes to Ds_CadastroECF, and 7 at position 35 goes to Cd_GrupoTipoRecebimento.
    ' The last three values, 9, 0 and 1, go to Cd_ModoAutorizacaoRecebimento, Ic_AceitoPOS and
    ' Cd_PessoaUsuaria.
    sql.AppendLine("		   Values(195,'SAGE',0,0,0,0,0,0,0,1,1,1,1,1,0,0,0,0,0,NULL,0,2,0,0,0,0,0,0,0,4,0,0,'SAGE',NULL,7,0,0,0,0,0,1,0,0,0,NULL,99,2,9,0,1)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 196)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("           ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("           ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("           ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("           ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("           ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("           ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    sql.AppendLine("		   Values(196,'SITEF COMBUSTIVEL',0,0,0,0,0,0,0,1,1,1,1,1,0,0,0,0,0,NULL,0,2,0,0,0,0,0,0,0,4,0,0,'CARTÃO',NULL,7,0,0,0,0,0,1,0,0,0,NULL,99,2,6,0,1)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento ")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 197)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("           ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("           ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("           ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("           ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("           ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("           ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    ' Code 197 is the only one of the six rows with Ic_AceitoPOS = 1 and No_FormaPagamentoNfe = 3;
    ' the other rows use 0 or NULL and 99. It also sets Fl_AceitarDataPassada to 0 and
    ' Fl_SomarNoFaturamento to 1, which differs from 195 and 196.
    sql.AppendLine("		   Values(197,'SITEF',0,0,0,0,0,0,0,1,1,1,0,1,0,0,0,0,1,NULL,4,2,0,0,0,0,0,0,0,3,0,0,'CARTAO',NULL,7,0,0,0,1,0,NULL,0,NULL,0,NULL,3,2,5,1,1)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 198)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("           ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("           ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("           ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("           ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("           ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("           ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    ' Code 198 sets Ic_EResgateFidelidade (position 44) to 1 and leaves
    ' Cd_AdministradoraFidelidade at 0. Its Fl_AceitarDataFutura value is 0.
    sql.AppendLine("		   Values(198,'CASHBACK BEBLUE',0,0,0,0,0,0,0,1,0,1,0,1,0,0,0,0,1,NULL,4,2,0,0,0,0,0,0,0,4,0,0,'CASHBACK',NULL,7,0,0,0,0,0,NULL,1,NULL,1,0,99,2,8,0,1)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento ")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 199)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("           ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("           ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("           ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("           ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("           ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("           ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    ' The final NULL, NULL leaves both Cd_ModoAutorizacaoRecebimento and Ic_AceitoPOS empty for
    ' code 199. Cd_AdministradoraFidelidade at position 45 is 1.
    sql.AppendLine("     VALUES (199,'PROGRAMA LITRUS',0,0,0,0,0,0,0,1,0,1,0,1,0,0,0,0,0,NULL,4,2,0,0,0,0,0,0,0,3,0,0,'VENDA A PRAZO',NULL,7,0,0,0,0,0,1,1,0,1,1,99,2,NULL,NULL,1)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   TipoRecebimento ")
    sql.AppendLine("			  Where  Cd_TipoRecebimento = 200)")
    sql.AppendLine("INSERT INTO TipoRecebimento")
    sql.AppendLine("           (Cd_TipoRecebimento,Nm_TipoRecebimento,Fl_DigCmc7,Fl_DigBanco,Fl_DigAgencia,Fl_DigConta,Fl_DigNumero,Fl_DigOperacao,Fl_AceitarValorNegativo,Fl_AceitarValorPositivo")
    sql.AppendLine("           ,Fl_AceitarDataFutura,Fl_AceitarDataAtual,Fl_AceitarDataPassada,Fl_AceitarDuplicidade,Fl_AvisarParaAnotaNumero,Fl_DisCobranca,Fl_DisParaSuprimento,Fl_eCheque,Fl_SomarNoFaturamento")
    sql.AppendLine("           ,Nm_Mensagem,No_TipoPagamento,No_TipoVencimento,Fl_PermitirTrocoNaVenda,Ic_ExigirRecebimentoMesmoValorCompra,Vl_AdmitidoDiferencaValorCompraERecebimento,Fl_eCartaFrete")
    sql.AppendLine("           ,Fl_eValeTrocoCartaFrete,Fl_eChequeTroco,Fl_PermitidoTroco,No_SequenciaColunaRelatorioRecebimentos,Fl_eTransferenciaBanco,Fl_eChequeTrocoRetornado")
    sql.AppendLine("           ,Ds_CadastroECF,Cd_BandeiraCartao,Cd_GrupoTipoRecebimento,Ic_EHaverEmitido,Ic_EHaverRecebido,Ic_eGeradoDeTefOuTecban,No_ChecksumPAF,Ic_Sincronizado")
    sql.AppendLine("           ,No_Atualizacao,Ic_PermitirSomenteUmCombustivelPorCupom,No_BDFezAtualizacao,Ic_EResgateFidelidade,Cd_AdministradoraFidelidade,No_FormaPagamentoNfe,No_TipoIntegracaoRecebimento")
    sql.AppendLine("           ,Cd_ModoAutorizacaoRecebimento,Ic_AceitoPOS,Cd_PessoaUsuaria)")
    ' Code 200 uses the same name text for both Nm_TipoRecebimento and Ds_CadastroECF. Its
    ' Cd_ModoAutorizacaoRecebimento is NULL.
    sql.AppendLine("		   Values(200,'BAIXA FOLHA DE PGTO',0,0,0,0,0,0,0,1,1,1,1,1,0,0,0,0,0,NULL,0,2,0,0,0,0,0,0,0,4,0,0,'BAIXA FOLHA DE PGTO',NULL,7,0,0,0,0,0,1,0,0,0,NULL,99,2,NULL,0,1)")
    sql.AppendLine("")
    ' Only rows whose Cd_PessoaUsuaria is NULL are changed. Rows that already have a value are
    ' never overwritten, so running this statement again changes nothing.
    sql.AppendLine("UPDATE LancamentoPontoProgramaFidelidade")
    sql.AppendLine("SET    Cd_PessoaUsuaria = 1")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria Is NULL")
    sql.AppendLine("")
    ' The check uses INFORMATION_SCHEMA.COLUMNS rather than catching an error, so the ALTER runs
    ' only on databases that lack the column. The new column is nullable, so existing Relatorio
    ' rows receive NULL.
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
    sql.AppendLine("	          Where  TABLE_NAME = 'Relatorio'")
    sql.AppendLine("                     And COLUMN_NAME = 'Ds_CamposFiltrosDesabilitar')")
    sql.AppendLine("ALTER Table Relatorio")
    sql.AppendLine("ADD Ds_CamposFiltrosDesabilitar Varchar(200) NULL")
    sql.AppendLine("")
    ' ALTER TABLE ADD appends at the end of the table. When both columns are added here,
    ' Ds_CamposFiltrosObrigatorio becomes the last column of Relatorio, right after
    ' Ds_CamposFiltrosDesabilitar. The positional inserts in the second 1491 part rely on this
    ' order.
    sql.AppendLine("If Not Exists(Select *")
    sql.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
    sql.AppendLine("	          Where  TABLE_NAME = 'Relatorio'")
    sql.AppendLine("                     And COLUMN_NAME = 'Ds_CamposFiltrosObrigatorio')")
    sql.AppendLine("ALTER Table Relatorio")
    sql.AppendLine("ADD Ds_CamposFiltrosObrigatorio Varchar(200) NULL")
    sql.AppendLine("")


    ' The returned text has no GO separators. Whatever runs it must therefore accept all the
    ' statements as one piece of text.
    Return sql.ToString

  End Function

  ''' <summary>
  ''' Returns the first 1491 part. It creates ParametroPortalCliente with its keys, adds a portal
  ''' nickname column to Cliente, drops No_LocalChamada from Relatorio, and raises the minimum
  ''' permitted versions.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1SQL() As String
    Dim sql As New StringBuilder

    ' Unlike the guarded steps that follow, this CREATE TABLE and the three ALTER and CREATE INDEX
    ' statements after it have no existence check. The batch therefore expects
    ' ParametroPortalCliente not to exist yet.
    sql.AppendLine("CREATE TABLE ParametroPortalCliente(")
    sql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
    sql.AppendLine("	Id_ConexaoControlador integer  NOT NULL ,")
    sql.AppendLine("	Nm_ApelidoPortalCliente varchar(10)  NOT NULL )")
    sql.AppendLine("")
    sql.AppendLine("ALTER TABLE ParametroPortalCliente")
    ' Cd_PessoaUsuaria is the clustered primary key, so each company has at most one
    ' ParametroPortalCliente row.
    sql.AppendLine("	ADD  PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC)")
    sql.AppendLine("")
    sql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1ParametroPortalCliente ON ParametroPortalCliente( ")
    sql.AppendLine("	Cd_PessoaUsuaria      ASC)")
    sql.AppendLine("")
    sql.AppendLine("ALTER TABLE ParametroPortalCliente")
    ' Every row must reference an existing EmpresaUsuaria, so rows can be added only after the
    ' matching company exists.
    sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
    sql.AppendLine("")
    sql.AppendLine("If Not Exists (Select  *")
    sql.AppendLine("               From    INFORMATION_SCHEMA.COLUMNS")
    sql.AppendLine("               Where   TABLE_NAME = 'Cliente'")
    sql.AppendLine("		               And COLUMN_NAME = 'Nm_ApelidoPortalCliente')")
    ' The column is added as nullable, so existing Cliente rows start with no nickname. Its width
    ' of 10 matches Nm_ApelidoPortalCliente in the new table.
    sql.AppendLine("ALTER TABLE Cliente")
    sql.AppendLine("ADD Nm_ApelidoPortalCliente varchar(10)")
    sql.AppendLine("")
    ' The check is IF EXISTS, the reverse of the other guards, so the drop is skipped when the
    ' column is already gone. Removing the column reduces Relatorio's column count, and the
    ' positional inserts in the second part depend on that.
    sql.AppendLine("If Exists (Select  *")
    sql.AppendLine("           From    INFORMATION_SCHEMA.COLUMNS")
    sql.AppendLine("           Where  TABLE_NAME = 'Relatorio'")
    sql.AppendLine("		          And COLUMN_NAME = 'No_LocalChamada')")
    sql.AppendLine("Alter Table Relatorio")
    sql.AppendLine("Drop Column No_LocalChamada")
    sql.AppendLine("")
    ' There is no WHERE clause, so every Parametro row gets 1491 as the minimum PDV, RetFiscal and
    ' RetGerencial version.
    sql.AppendLine("UpDate Parametro")
    sql.AppendLine("Set    No_VersaoMinimaPermitidaPDV = 1491")
    sql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1491")
    sql.AppendLine("	  ,No_VersaoMinimaPermitidaRetGerencial = 1491")
    sql.AppendLine("")


    Return sql.ToString

  End Function

  ''' <summary>
  ''' Returns the second 1491 part. It registers reports 140, 166, 167 and 168 for company 1, then
  ''' shows each one in one external place and one internal place through LocalRelatorioMostrado.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("--INSERT NOVOS RELATORIOS")
    ' The insert lists no columns, so its 15 values fill Relatorio's columns in table order. The
    ' count must match the table as shaped by the 1490 step and the first 1491 part. The last two
    ' values, 'IcAfericao,IcBaixado' and 'DtInicial,DtFinal', are comma-separated field lists that
    ' fall into the two filter columns added in 1490.
    sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 140)")
    sql.AppendLine("Insert Into Relatorio Values(1,140,41,'RelAbastecimento17.rpt','Produto',NULL,1,NULL,NULL,0,NULL,NULL,NULL,'IcAfericao,IcBaixado','DtInicial,DtFinal')")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 166)")
    ' Reports 166, 167 and 168 share group 26 and the same filter lists. They differ only in
    ' report code and .rpt file name.
    sql.AppendLine("Insert Into Relatorio Values(1,166,26,'RelKardex12.rpt','-',NULL,1,NULL,NULL,0,1,NULL,NULL,'CdGrupoProduto','DtInicial,DtFinal,CdProduto')")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 167)")
    sql.AppendLine("Insert Into Relatorio Values(1,167,26,'RelKardex2.rpt', '-',NULL,1,NULL,NULL,0,1,NULL,NULL,'CdGrupoProduto','DtInicial,DtFinal,CdProduto')")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 168)")
    sql.AppendLine("Insert Into Relatorio Values(1,168,26,'RelKardex1.rpt', '-',NULL,1,NULL,NULL,0,1,NULL,NULL,'CdGrupoProduto','DtInicial,DtFinal,CdProduto')")
    sql.AppendLine("")
    sql.AppendLine("--EXTERNO                            ")
    ' Each placement row is identified by company, report code and place name. Without the place
    ' name in the guard, the external insert would block the internal one for the same report.
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 140 And Ds_LocalRelatorio = 'Bico')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,140,'Bico','Abastecimentos e NFC-e (Todos em um periodo)',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 166 And Ds_LocalRelatorio = 'kardex')")
    ' The external place for the three Kardex reports is 'kardex', and the descriptions below are
    ' the texts paired with each report code.
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,166,'kardex','Histórico do Custo Médio',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 167 And Ds_LocalRelatorio = 'kardex')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,167,'kardex','Kardex - Analítico',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 168 And Ds_LocalRelatorio = 'kardex')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,168,'kardex','Kardex - Sintético',1,0)")
    sql.AppendLine("")
    sql.AppendLine("--INTERNO")
    ' The internal places mirror the external ones: 'Bico' becomes 'BicoInterno', and 'kardex'
    ' becomes 'ProdutoInterno'. Each report therefore ends up with exactly two placement rows.
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 140 And Ds_LocalRelatorio = 'BicoInterno')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,140,'BicoInterno','Abastecimentos e NFC-e (Todos em um periodo)',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 166 And Ds_LocalRelatorio = 'ProdutoInterno')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,166,'ProdutoInterno','Histórico do Custo Médio',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 167 And Ds_LocalRelatorio = 'ProdutoInterno')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,167,'ProdutoInterno','Kardex - Analítico',1,0)")
    sql.AppendLine("")
    sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 168 And Ds_LocalRelatorio = 'ProdutoInterno')")
    sql.AppendLine("Insert Into LocalRelatorioMostrado Values(1,168,'ProdutoInterno','Kardex - Sintético',1,0)")
    sql.AppendLine("")


    ' The text contains only guarded inserts, so running it again on the same database adds no
    ' duplicate Relatorio or LocalRelatorioMostrado rows.
    Return sql.ToString

  End Function


End Class
