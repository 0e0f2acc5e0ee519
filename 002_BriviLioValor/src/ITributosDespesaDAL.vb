''' <summary>
''' Declares data access for expense tax rows identified by five values together: CFOP code, user
''' company, expense number, the String NoSitTributaria and the Decimal TxIcms. _consultar accepts
''' any of these as optional filters, with 0 or an empty string as defaults. Writes and row
''' checksums go through a TributosDespesaBO.
''' </summary>
Public Interface ITributosDespesaDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoDespesa As Integer = 0, Optional ByVal NoSitTributaria As String = "", Optional ByVal TxIcms As decimal = 0) As System.Data.Common.DbDataReader
	''' <summary>
	''' All five key parts are ByRef. When a literal or a property is passed, Visual Basic uses a
	''' temporary copy, so any write-back does not reach a literal.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As decimal) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As decimal)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As decimal) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As decimal) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO)
	''' <summary>
	''' The table-level checksum members take only the BancoDeDados and return nothing or a single
	''' Boolean for the whole table.
	''' </summary>
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO) As Boolean
End Interface
