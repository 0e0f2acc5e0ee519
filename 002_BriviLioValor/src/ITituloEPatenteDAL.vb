''' <summary>
''' Declares data access for a table keyed by one Integer code. Reads return DbDataReader objects
''' and writes take a TituloEPatenteBO. Row and table checksum members can update or validate.
''' </summary>
Public Interface ITituloEPatenteDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTituloEPatente As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTituloEPatente As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTituloEPatente As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTituloEPatente As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTituloEPatente As Integer) As Integer	
	''' <summary>
	''' Row checksum update and validation take the business object, while _obterNoCheckSum takes
	''' only the key and returns an Integer.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TituloEPatenteBO As TituloEPatenteBO) As Boolean
End Interface
