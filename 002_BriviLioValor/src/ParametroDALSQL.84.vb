' Builds T-SQL schema-upgrade scripts as strings, one per version part, and leaves running them to
' the caller. Each change is guarded by an IF NOT EXISTS check on the catalog views, so rerunning
' a script skips steps already applied. Within a script, each new column is added before the index
' and foreign key that reference it.
Partial Friend Class ParametroDALSQL

	''' <summary>
	''' Adds three nullable columns to ItemNotaSaida, then an index and a foreign key on
	''' Cd_FonteIncidenciaImposto.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='ItemNotaSaida' AND COLUMN_NAME = 'Vl_FederalSeProdutoNacional')")
		sql.AppendLine("ALTER TABLE ItemNotaSaida")
		sql.AppendLine("ADD Vl_FederalSeProdutoNacional money NULL")
		sql.AppendLine("")
		sql.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='ItemNotaSaida' AND COLUMN_NAME = 'Vl_EstadualSeProdutoNacional')")
		sql.AppendLine("ALTER TABLE ItemNotaSaida")
		sql.AppendLine("ADD Vl_EstadualSeProdutoNacional money NULL")
		sql.AppendLine("")
		sql.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='ItemNotaSaida' AND COLUMN_NAME = 'Cd_FonteIncidenciaImposto')")
		sql.AppendLine("ALTER TABLE ItemNotaSaida")
		sql.AppendLine("ADD	Cd_FonteIncidenciaImposto integer NULL")
		sql.AppendLine("")
		' The index check looks only at the name in sys.indexes, without the table, so an index of
		' that name on any table also skips creation.
		sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF6ItemNotaSaida')")
		sql.AppendLine("CREATE NONCLUSTERED INDEX XIF6ItemNotaSaida ON ItemNotaSaida(Cd_FonteIncidenciaImposto ASC);")
		sql.AppendLine("")
		' This matches any foreign key between these two tables, whatever its columns. The
		' constraint is unnamed, so SQL Server generates its name.
		sql.AppendLine("IF NOT EXISTS (SELECT * FROM sys.foreign_keys WHERE parent_object_id = OBJECT_ID('ItemNotaSaida') AND referenced_object_id = OBJECT_ID('FonteIncidenciaImposto'))")
		sql.AppendLine("ALTER TABLE ItemNotaSaida")
		sql.AppendLine("	ADD  FOREIGN KEY (Cd_FonteIncidenciaImposto) REFERENCES FonteIncidenciaImposto(Cd_FonteIncidenciaImposto);")
		sql.AppendLine("")
		Return sql.ToString()
	End Function

	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='Caixa' AND COLUMN_NAME = 'Cd_FolhaDePagamento')")
		sql.AppendLine("ALTER TABLE Caixa")
		sql.AppendLine("ADD Cd_FolhaDePagamento  int  NULL")
		sql.AppendLine("")
		' The index keys follow the same three columns, in the same order, as the composite
		' foreign key below.
		sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3Caixa')")
		sql.AppendLine("CREATE NONCLUSTERED INDEX XIF3Caixa ON Caixa(")
		sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
		sql.AppendLine("	Cd_FolhaDePagamento   ASC,")
		sql.AppendLine("	Cd_Funcionario        ASC)")
		sql.AppendLine("")
		' SQL Server requires the referenced three columns to form a primary key or unique key on
		' FolhaDePagamentoFuncionario.
		sql.AppendLine("IF NOT EXISTS (SELECT * FROM sys.foreign_keys WHERE parent_object_id = OBJECT_ID('Caixa') AND referenced_object_id = OBJECT_ID('FolhaDePagamentoFuncionario'))")
		sql.AppendLine("ALTER TABLE Caixa")
		sql.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_FolhaDePagamento,Cd_Funcionario) REFERENCES")
		sql.AppendLine("     FolhaDePagamentoFuncionario(Cd_PessoaUsuaria,Cd_FolhaDePagamento,Cd_Funcionario)")
		sql.AppendLine("")
		Return sql.ToString()
	End Function

	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2SQL() As String
		Dim sql As New System.Text.StringBuilder

		' The INCLUDE columns are stored at the index leaf, so queries seeking by user and expense
		' can read them without going back to the table.
		sql.AppendLine("If Not EXISTS(SELECT * FROM sys.indexes WHERE name = 'XContaGerencial')")
		sql.AppendLine("CREATE NONCLUSTERED INDEX XContaGerencial")
		sql.AppendLine("On Despesa (Cd_PessoaUsuaria,Cd_Despesa)")
		sql.AppendLine("INCLUDE(Cd_SeqDespesa, Dt_Lancamento, Cd_Fornecedor, No_Nota, Vl_Total, Dt_Inclusao, Ds_Despesa, Ic_LancamentoFeitoPeloSistema, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao, No_TipoDespesa, Cd_TipoDocumentoDespesa, Dt_Pagamento)")
		sql.AppendLine("")
		Return sql.ToString()
	End Function

End Class
