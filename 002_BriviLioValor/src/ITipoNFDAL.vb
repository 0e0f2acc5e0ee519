''' <summary>
''' Declares data access for a table whose rows are identified by two values together: the Integer
''' user company code and a Byte CdTipoNF. Every single-row member takes both parts ByRef. The table
''' has the same row and table checksum members as its siblings.
''' </summary>
Public Interface ITipoNFDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' The two availability filters are Integer and default to -1, a value apart from 0 and 1. The
	''' Byte type limits CdTipoNF to 0 through 255.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal IcDisponivelNaSaida As Integer = - 1, Optional ByVal IcDisponivelNaEntrada As Integer = - 1) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoNFBO As TipoNFBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoNFBO As TipoNFBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoNFBO As TipoNFBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoNFBO As TipoNFBO) As Boolean
End Interface
