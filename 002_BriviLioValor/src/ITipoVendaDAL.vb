''' <summary>
''' Declares data access for sale types keyed by user company and an Integer CdTipoVenda. It has the
''' usual reads, writes and row and table checksum members. Two query members share one parameter
''' list of code, flag and receipt-form filters, and both return a DbDataReader that the caller must
''' dispose.
''' </summary>
Public Interface ITipoVendaDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' The three Ic flags are Integer and default to -1, while NoFormaRecebimento defaults to 0
	''' like the codes.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = - 1, Optional ByVal IcExigirCliente As Integer = - 1, Optional ByVal IcGerarNfNaVenda As Integer = - 1, Optional ByVal NoFormaRecebimento As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO) As Boolean
	''' <summary>
	''' Has exactly the same optional filters and defaults as _consultar, so callers can switch
	''' between the two without changing arguments.
	''' </summary>
	Function _consultarTipoVenda(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = - 1, Optional ByVal IcExigirCliente As Integer = - 1, Optional ByVal IcGerarNfNaVenda As Integer = - 1, Optional ByVal NoFormaRecebimento As Integer = 0) As System.Data.Common.DbDataReader
End Interface
