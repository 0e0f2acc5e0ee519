''' <summary>
''' Declares data access for one table keyed by a single Integer code. Reads come back as
''' DbDataReader objects, and writes take a TipoLogradouroBO. Checksum members update or validate
''' either one row or the whole table. Every member takes BancoDeDados ByRef, so an implementation
''' may replace the caller's reference.
''' </summary>
Public Interface ITipoLogradouroDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoLogradouro As Integer = 0, Optional ByVal NmTipoLogradouro As String = "") As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoLogradouro As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoLogradouroBO As TipoLogradouroBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoLogradouroBO As TipoLogradouroBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoLogradouro As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoLogradouro As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoLogradouro As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLogradouroBO As TipoLogradouroBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	''' <summary>
	''' Table validation takes no key and returns one Boolean for the whole table, while row
	''' validation works from a business object instead of the code.
	''' </summary>
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLogradouroBO As TipoLogradouroBO) As Boolean
End Interface
