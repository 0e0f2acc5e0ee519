''' <summary>
''' Declares data access for a table keyed by one Integer code that can also be filtered by name.
''' Reads return a DbDataReader and writes take the matching business object. No checksum update or
''' validation is offered.
''' </summary>
Public Interface ITipoParametroEmpresaUsuariaDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoParametroEmpresaUsuaria As Integer = 0, Optional ByVal NmTipoParametroEmpresaUsuaria As String = "") As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO)
	''' <summary>
	''' The code is passed ByRef here and in _existe, so an implementation can write back to the
	''' caller's variable.
	''' </summary>
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As Integer	
End Interface
