' Builds the T-SQL text for schema and data updates tied to versions 1523, 1527 and 1528, each
' function returning one script string made with its own StringBuilder and sharing no state with
' the others. The two functions for the view vCartaFrete carry the same SELECT body, one with
' ALTER and one with CREATE. In SQL Server, ALTER fails when the view is absent and CREATE fails
' when it exists, so against a given database only one of them can succeed. Parte6 adds the
' ComboProduto.Ic_Ativo column that Parte7 later fills, so Parte6 has to run first. Most
' statements sit behind existence checks, so running a script again skips work already done.
Imports System.Text
Partial Class ParametroDALSQL

	''' <summary>
	''' Returns the ALTER form of the vCartaFrete view. SQL Server requires ALTER VIEW to be the
	''' only statement in its batch, which is why the string holds nothing else.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5SQL() As String
		Dim cm As New StringBuilder

		cm.AppendLine("ALTER View vCartaFrete As ")
		' Id is computed by ROW_NUMBER each time the view is queried, ordered by company code and
		' then client code, so it is not a stored key.
		cm.AppendLine("SELECT	 ROW_NUMBER() OVER(order by CartaFrete.Cd_PessoaUsuaria,CartaFrete.Cd_Cliente) Id,")
		cm.AppendLine("		 CartaFrete.Cd_PessoaUsuaria As [Cod Empresa],")
		cm.AppendLine("         CartaFrete.Cd_Cliente As [Cod Cliente],")
		cm.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
		cm.AppendLine("         TipoCartaFrete.Nm_TipoCartaFrete As [Tipo],")
		cm.AppendLine("		 CartaFrete.No_SituacaoCartaFrete As [Cod Situacao],")
		' Simple CASE: status 1, 2 and 3 map to text, and any other code gives an empty string. A
		' NULL status fails every WHEN test, so it also gives ''. For example, code 4 gives '' and
		' code 2 gives 'RECEBIDO'.
		cm.AppendLine("		 Case CartaFrete.No_SituacaoCartaFrete ")
		cm.AppendLine("		      When 1 Then 'DIGITADO'")
		cm.AppendLine("		      When 2 Then 'RECEBIDO'")
		cm.AppendLine("		      When 3 Then 'FATURADO'")
		cm.AppendLine("              Else ''")
		cm.AppendLine("		 End As [Situacao],")
		cm.AppendLine("		 CartaFrete.Cd_ContaAReceber As [Cod Fatura],")
		cm.AppendLine("         CartaFrete.Ds_CartaFrete As [Numero],")
		' Convert(Date, ...) keeps the day and drops the time of day, so two due times on the same
		' day show the same Vencimento.
		cm.AppendLine("         Convert(Date,CartaFrete.Dt_Vencimento) As [Vencimento],")
		cm.AppendLine("         Convert(Date,Recebimento.Dt_Lancamento) As [Lancamento],")
		cm.AppendLine("         Convert(Date,CartaFrete.Dt_Faturamento) As [Faturamento],")
		cm.AppendLine("         CartaFrete.Vl_FretePeso As [Frete Peso],")
		' Desconto adds seven columns. In SQL, a NULL in any one of them makes the whole sum NULL,
		' not a partial total. For example, DescontoQuebra 10 and IRRF 2 with the other five at 0
		' gives 12, but if Vl_Seguro is NULL the result is NULL.
		cm.AppendLine("         CartaFrete.Vl_DescontoQuebra + CartaFrete.Vl_IRRF + CartaFrete.Vl_Seguro + CartaFrete.Vl_SestSenat + CartaFrete.Vl_RetencaoINSS + CartaFrete.Vl_Adiantamento + CartaFrete.Vl_FaltaMercadoria As [Desconto], ")
		' Reembolso follows the same NULL rule over four values. Vl_ValePedagio has no table
		' prefix, so it resolves only while exactly one of the joined tables has a column of that
		' name.
		cm.AppendLine("         CartaFrete.Vl_ICMS + CartaFrete.Vl_Classificacao + CartaFrete.Vl_Estadia + Vl_ValePedagio As [Reembolso],")
		cm.AppendLine("         CartaFrete.Vl_CartaFrete As [Valor]")
		cm.AppendLine("FROM     CartaFrete")
		' The joins are all INNER, so a CartaFrete row appears only if its client, its type and a
		' Recebimento row all match.
		cm.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
		cm.AppendLine("         INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
		' A CartaFrete row with several Recebimento rows for the same Cd_SequencialCartaFrete
		' appears once per Recebimento row, each with that row's Lancamento.
		cm.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CartaFrete.Cd_SequencialCartaFrete")
		cm.AppendLine("")
		Return cm.ToString
	End Function

	''' <summary>
	''' CREATE counterpart of the view above. Its body must be kept identical to the ALTER version
	''' whenever either one is edited, or the result will depend on which script ran.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte55SQL() As String
		Dim cm As New StringBuilder

		cm.AppendLine("CREATE View vCartaFrete As ")
		cm.AppendLine("SELECT	 ROW_NUMBER() OVER(order by CartaFrete.Cd_PessoaUsuaria,CartaFrete.Cd_Cliente) Id,")
		cm.AppendLine("		 CartaFrete.Cd_PessoaUsuaria As [Cod Empresa],")
		cm.AppendLine("         CartaFrete.Cd_Cliente As [Cod Cliente],")
		cm.AppendLine("		 Pessoa.Nm_Pessoa As [Cliente],")
		cm.AppendLine("         TipoCartaFrete.Nm_TipoCartaFrete As [Tipo],")
		cm.AppendLine("		 CartaFrete.No_SituacaoCartaFrete As [Cod Situacao],")
		cm.AppendLine("		 Case CartaFrete.No_SituacaoCartaFrete ")
		cm.AppendLine("		      When 1 Then 'DIGITADO'")
		cm.AppendLine("		      When 2 Then 'RECEBIDO'")
		cm.AppendLine("		      When 3 Then 'FATURADO'")
		cm.AppendLine("              Else ''")
		cm.AppendLine("		 End As [Situacao],")
		cm.AppendLine("		 CartaFrete.Cd_ContaAReceber As [Cod Fatura],")
		cm.AppendLine("         CartaFrete.Ds_CartaFrete As [Numero],")
		cm.AppendLine("         Convert(Date,CartaFrete.Dt_Vencimento) As [Vencimento],")
		cm.AppendLine("         Convert(Date,Recebimento.Dt_Lancamento) As [Lancamento],")
		cm.AppendLine("         Convert(Date,CartaFrete.Dt_Faturamento) As [Faturamento],")
		cm.AppendLine("         CartaFrete.Vl_FretePeso As [Frete Peso],")
		cm.AppendLine("         CartaFrete.Vl_DescontoQuebra + CartaFrete.Vl_IRRF + CartaFrete.Vl_Seguro + CartaFrete.Vl_SestSenat + CartaFrete.Vl_RetencaoINSS + CartaFrete.Vl_Adiantamento + CartaFrete.Vl_FaltaMercadoria As [Desconto], ")
		cm.AppendLine("         CartaFrete.Vl_ICMS + CartaFrete.Vl_Classificacao + CartaFrete.Vl_Estadia + Vl_ValePedagio As [Reembolso],")
		cm.AppendLine("         CartaFrete.Vl_CartaFrete As [Valor]")
		cm.AppendLine("FROM     CartaFrete")
		cm.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
		cm.AppendLine("         INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
		cm.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CartaFrete.Cd_SequencialCartaFrete")
		cm.AppendLine("")
		Return cm.ToString
	End Function
	''' <summary>
	''' Adds and drops columns, an index and a foreign key. Each change checks the catalog first, so
	''' a rerun finds the work already done and skips it.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6SQL() As String
		Dim cm As New StringBuilder
		' A T-SQL IF without BEGIN/END governs only the single next statement. Each ALTER must
		' therefore follow its check directly, and a statement placed between them would run
		' unconditionally.
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'NegociacaoDePreco' And COLUMN_NAME = 'Ic_ExigirIdentificacaoDoClienteNoAbastecimento')")
		cm.AppendLine("ALTER TABLE NegociacaoDePreco")
		' Columns added as NULL need no default, and rows that already exist receive NULL.
		cm.AppendLine("ADD Ic_ExigirIdentificacaoDoClienteNoAbastecimento bit NULL")
		cm.AppendLine("")
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'NegociacaoDePreco' And COLUMN_NAME = 'Ic_AceitarProgramaFidelidadeAdministradora')")
		cm.AppendLine("ALTER TABLE NegociacaoDePreco")
		cm.AppendLine("ADD Ic_AceitarProgramaFidelidadeAdministradora bit NULL")
		cm.AppendLine("")
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Abastecimento' And COLUMN_NAME = 'Ds_IdentificadorRfidCliente')")
		cm.AppendLine("ALTER TABLE Abastecimento")
		cm.AppendLine("ADD Ds_IdentificadorRfidCliente varchar(16) NULL")
		cm.AppendLine("")
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Abastecimento' And COLUMN_NAME = 'Cd_ClienteFidelidade')")
		cm.AppendLine("ALTER TABLE Abastecimento")
		cm.AppendLine("ADD Cd_ClienteFidelidade int NULL")
		cm.AppendLine("")
		' The index is looked up by name across every table's indexes, not only those of
		' Abastecimento. It covers the Cd_ClienteFidelidade column added just above, so that
		' addition must come first.
		cm.AppendLine("If Not exists(select * from sys.indexes WHERE name = 'XIF19Abastecimento')")
		cm.AppendLine("CREATE INDEX XIF19Abastecimento ON Abastecimento( ")
		cm.AppendLine("	Cd_ClienteFidelidade  ASC)")
		cm.AppendLine("")
		' The constraint is created without a name, so SQL Server generates one. That is why the
		' check matches table, column id and referenced table instead of a name, and any existing
		' key of that shape counts.
		cm.AppendLine("If Not Exists(Select * From sys.foreign_key_columns Where parent_object_id = OBJECT_ID('Abastecimento') And parent_column_id = COLUMNPROPERTY(OBJECT_ID('Abastecimento'), 'Cd_ClienteFidelidade', 'ColumnId') And referenced_object_id = OBJECT_ID('ClienteFidelidade'))")
		cm.AppendLine("ALTER TABLE Abastecimento")
		cm.AppendLine("	ADD  FOREIGN KEY (Cd_ClienteFidelidade) REFERENCES ClienteFidelidade(Cd_ClienteFidelidade)")
		cm.AppendLine("")
		' The drops are guarded by Exists, the reverse of the adds, so a rerun after the column is
		' gone does nothing.
		cm.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ClienteFidelidade' And COLUMN_NAME = 'Im_Etiqueta')")
		cm.AppendLine("ALTER TABLE ClienteFidelidade")
		cm.AppendLine("DROP COLUMN Im_Etiqueta")
		cm.AppendLine("")
		cm.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CartaoRfId' And COLUMN_NAME = 'Cd_Coluna')")
		cm.AppendLine("ALTER TABLE CartaoRfId")
		cm.AppendLine("DROP COLUMN Cd_Coluna")
		cm.AppendLine("")
		cm.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CartaoRfId' And COLUMN_NAME = 'Cd_Cliente')")
		cm.AppendLine("ALTER TABLE CartaoRfId")
		cm.AppendLine("DROP COLUMN Cd_Cliente")
		cm.AppendLine("")
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CartaoRfId' And COLUMN_NAME = 'Im_Etiqueta')")
		cm.AppendLine("ALTER TABLE CartaoRfId")
		cm.AppendLine("ADD Im_Etiqueta Image NULL")
		cm.AppendLine("")
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CartaoRfId' And COLUMN_NAME = 'Im_Veiculo')")
		cm.AppendLine("ALTER TABLE CartaoRfId")
		cm.AppendLine("ADD Im_Veiculo Image NULL")
		cm.AppendLine("")
		' A NOT NULL column with a default fills every existing CartaoRfId row with 1 when it is
		' added.
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CartaoRfId' And COLUMN_NAME = 'No_TipoIdentificacao')")
		cm.AppendLine("ALTER TABLE CartaoRfId")
		cm.AppendLine("ADD No_TipoIdentificacao int Not NULL Default 1")
		cm.AppendLine("")
		' Created nullable here. The last statement of Parte7 then sets the value, and it depends
		' on this column already existing.
		cm.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ComboProduto' And COLUMN_NAME = 'Ic_Ativo')")
		cm.AppendLine("ALTER TABLE ComboProduto")
		cm.AppendLine("ADD Ic_Ativo bit NULL")
		cm.AppendLine("")

		Return cm.ToString
	End Function

	''' <summary>
	''' Registers report filters, reports and the places where reports are shown. Filters 44 and 45
	''' are inserted before the Relatorio rows that cite them.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7SQL() As String
		Dim cm As New StringBuilder
		cm.AppendLine("--INSERT TABELA FILTRO RELATORIO ")
		cm.AppendLine("")
		' The guard checks only the key. An existing row 44 with different names is left
		' unchanged, not updated.
		cm.AppendLine("IF NOT Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 44)")
		cm.AppendLine("INSERT INTO FiltroRelatorio")
		cm.AppendLine("           (Cd_FiltroRelatorio")
		cm.AppendLine("           ,Nm_FiltroRelatorio")
		cm.AppendLine("           ,Ds_FiltroRelatorio)")
		cm.AppendLine("VALUES (44,'TipoNotaNumeroNotaFornecedorDataEmissaoDataEntrega','Tipo de nota, numero da nota, fornecedor, data de emissao e data de entrega')")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM FiltroRelatorio WHERE Cd_FiltroRelatorio = 45)")
		cm.AppendLine("INSERT INTO FiltroRelatorio")
		cm.AppendLine("           (Cd_FiltroRelatorio")
		cm.AppendLine("           ,Nm_FiltroRelatorio")
		cm.AppendLine("           ,Ds_FiltroRelatorio)")
		cm.AppendLine("VALUES (45,'ResumoCaixasDebitosCreditosEInformacoesAdicionais','Resumo dos caixas, Débitos, Créditos e informações adicionais')")
		cm.AppendLine("")
		' Relatorio rows are keyed here by company 1 and report code. If a row exists with other
		' values, it is kept as it is.
		cm.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 259)")
		cm.AppendLine("INSERT INTO Relatorio")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Cd_FiltroRelatorio")
		cm.AppendLine("           ,Nm_ArquivoRelatorio")
		cm.AppendLine("           ,Ds_Agrupamento")
		cm.AppendLine("           ,Ds_Aplicacao")
		cm.AppendLine("           ,Ic_Ativo")
		cm.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
		cm.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
		cm.AppendLine("           ,Ic_ExigirSincronizacao")
		cm.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
		cm.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
		cm.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
		cm.AppendLine("VALUES")
		' The thirteen values map by position to the thirteen listed columns. Here 44 is
		' Cd_FiltroRelatorio, 1 is Ic_Ativo and 0 is No_ExecutarAntesChamadaRelatorio.
		cm.AppendLine("	      (1,259,44,'RelItemNotaEntrada2.rpt', '-',NULL,1,0,NULL,NULL,NULL,NULL,NULL)")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 142)")
		cm.AppendLine("INSERT INTO Relatorio")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Cd_FiltroRelatorio")
		cm.AppendLine("           ,Nm_ArquivoRelatorio")
		cm.AppendLine("           ,Ds_Agrupamento")
		cm.AppendLine("           ,Ds_Aplicacao")
		cm.AppendLine("           ,Ic_Ativo")
		cm.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
		cm.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
		cm.AppendLine("           ,Ic_ExigirSincronizacao")
		cm.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
		cm.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
		cm.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
		cm.AppendLine("VALUES")
		' Report 142 uses filter 11, which is renamed by the UPDATE near the end.
		' 'NoSituacaoCredito' is placed both in the disabled fields and in the field that receives
		' no parameter, while 'CdCliente' is the required field.
		cm.AppendLine("	      (1,142,11,'RelRecebimento10.rpt', 'Situação do caixa + data de depósito',NULL,1,0,NULL,NULL,'NoSituacaoCredito','CdCliente','NoSituacaoCredito')")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 234)")
		cm.AppendLine("INSERT INTO Relatorio")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Cd_FiltroRelatorio")
		cm.AppendLine("           ,Nm_ArquivoRelatorio")
		cm.AppendLine("           ,Ds_Agrupamento")
		cm.AppendLine("           ,Ds_Aplicacao")
		cm.AppendLine("           ,Ic_Ativo")
		cm.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
		cm.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
		cm.AppendLine("           ,Ic_ExigirSincronizacao")
		cm.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
		cm.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
		cm.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
		cm.AppendLine("VALUES")
		cm.AppendLine("	      (1,234,45,'RelCaixa16.rpt','-',NULL,1,0,NULL,NULL,NULL,NULL,NULL)")
		cm.AppendLine("")
		' The check includes Ds_LocalRelatorio, so one report can be shown in several places.
		' Report 259 gets two rows, one for each place string.
		cm.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 259 And Ds_LocalRelatorio = 'Nota fiscal de entrada')")
		cm.AppendLine("INSERT INTO LocalRelatorioMostrado")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Ds_LocalRelatorio")
		cm.AppendLine("           ,Ds_Relatorio")
		cm.AppendLine("           ,Ic_UtilizadoSistema01")
		cm.AppendLine("           ,Ic_UtilizadoSistema05)")
		cm.AppendLine("VALUES")
		cm.AppendLine("           (1,259,'Nota fiscal de entrada','Relação de custos e margens',1,0)")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 259 And Ds_LocalRelatorio = 'NotaEntradaInterno')")
		cm.AppendLine("INSERT INTO LocalRelatorioMostrado")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Ds_LocalRelatorio")
		cm.AppendLine("           ,Ds_Relatorio")
		cm.AppendLine("           ,Ic_UtilizadoSistema01")
		cm.AppendLine("           ,Ic_UtilizadoSistema05)")
		cm.AppendLine("VALUES")
		cm.AppendLine("           (1,259,'NotaEntradaInterno','Relação de custos e margens',1,0)")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 142 And Ds_LocalRelatorio = 'ClienteInterno')")
		cm.AppendLine("INSERT INTO LocalRelatorioMostrado")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Ds_LocalRelatorio")
		cm.AppendLine("           ,Ds_Relatorio")
		cm.AppendLine("           ,Ic_UtilizadoSistema01")
		cm.AppendLine("           ,Ic_UtilizadoSistema05)")
		cm.AppendLine("VALUES")
		cm.AppendLine("           (1,142,'ClienteInterno','Cheque em carteira',1,0)")
		cm.AppendLine("")
		cm.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 234 And Ds_LocalRelatorio = 'CaixaInterno')")
		cm.AppendLine("INSERT INTO LocalRelatorioMostrado")
		cm.AppendLine("           (Cd_PessoaUsuaria")
		cm.AppendLine("           ,Cd_Relatorio")
		cm.AppendLine("           ,Ds_LocalRelatorio")
		cm.AppendLine("           ,Ds_Relatorio")
		cm.AppendLine("           ,Ic_UtilizadoSistema01")
		cm.AppendLine("           ,Ic_UtilizadoSistema05)")
		cm.AppendLine("VALUES")
		cm.AppendLine("           (1,234,'CaixaInterno','Resumo dos caixas',1,0)")
		cm.AppendLine("")
		' This UPDATE has no guard. Each run writes the same names to filter 11, so repeating it
		' changes nothing further.
		cm.AppendLine("update FiltroRelatorio")
		cm.AppendLine("set    Nm_FiltroRelatorio = 'ClienteIncluirContasInsolventes',")
		cm.AppendLine("       Ds_FiltroRelatorio = 'Cliente e Incluir contas insolventes'")
		cm.AppendLine("where  Cd_FiltroRelatorio = 11")
		cm.AppendLine("")
		' With no WHERE, every ComboProduto row becomes active. Any row set to 0 after an earlier
		' run is set back to 1 if the script runs again.
		cm.AppendLine("UpDate ComboProduto")
		cm.AppendLine("Set Ic_Ativo = 1")
		cm.AppendLine("")
		Return cm.ToString
	End Function

	''' <summary>
	''' The WHERE clause names only the report code, so report 35 gets the value 32 for every
	''' Cd_PessoaUsuaria, not just company 1.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1SQL() As String
		Dim cm As New StringBuilder

		cm.AppendLine("UPDATE Relatorio")
		cm.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 32")
		cm.AppendLine("WHERE  Cd_Relatorio = 35")
		cm.AppendLine("")

		Return cm.ToString
	End Function


	''' <summary>
	''' Widens Nm_UsuarioDB to varchar(100) in Sincronizacao and LogSincronizacao. The Exists guard
	''' skips a table that lacks the column. Reapplying the same size on a later run leaves the data
	''' unchanged.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1SQL() As String
		Dim cm As New StringBuilder
		cm.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Sincronizacao' And COLUMN_NAME = 'Nm_UsuarioDB')")
		cm.AppendLine("ALTER TABLE Sincronizacao")
		cm.AppendLine("ALTER COLUMN Nm_UsuarioDB Varchar(100)")
		cm.AppendLine("")
		cm.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LogSincronizacao' And COLUMN_NAME = 'Nm_UsuarioDB')")
		cm.AppendLine("ALTER TABLE LogSincronizacao")
		cm.AppendLine("ALTER COLUMN Nm_UsuarioDB Varchar(100)")
		cm.AppendLine("")

		Return cm.ToString
	End Function

End Class
