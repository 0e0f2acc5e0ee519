''' <summary>
''' Declares data access for states keyed by the Integer CdUF. Reads return DbDataReader objects and
''' writes take a UFBO. Row and table checksum members can update or validate.
''' </summary>
Public Interface IUFDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Besides CdUF, the filters accept the IBGE code, the state abbreviation and the name. _obter
	''' and the other single-row members use only CdUF.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdUF As Integer = 0, Optional ByVal CdUfIBGE As Integer = 0, Optional ByVal DsSiglaUF As String = "", Optional ByVal NmUF As String = "") As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdUF As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) As Boolean
End Interface
