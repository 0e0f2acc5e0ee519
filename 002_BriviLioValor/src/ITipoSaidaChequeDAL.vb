''' <summary>
''' Declares data access for a table keyed by one Integer code. Reads return DbDataReader objects,
''' writes take a TipoSaidaChequeBO, and matching row and table checksum members can update or
''' validate.
''' </summary>
Public Interface ITipoSaidaChequeDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' The key is named CdSaidaCheque throughout, not after the interface, and it is the same
	''' Integer in each member.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdSaidaCheque As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO) As Boolean
End Interface
