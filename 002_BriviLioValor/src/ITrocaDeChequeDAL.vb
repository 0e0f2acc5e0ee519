''' <summary>
''' Declares data access for cheque exchanges keyed by user company and an Integer exchange code,
''' with no checksum update or validation members.
''' </summary>
Public Interface ITrocaDeChequeDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Both filters are optional and default to 0.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTrocaDeCheque As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TrocaDeChequeBO As TrocaDeChequeBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TrocaDeChequeBO As TrocaDeChequeBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As Integer	
End Interface
