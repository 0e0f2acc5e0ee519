''' <summary>
''' Declares data access for carriers keyed by the Integer CdPessoa. A second set of members handles
''' the person record under the same key: obtain, include, alter, delete and an existence check.
''' Both sets take a TransportadorBO for writes.
''' </summary>
Public Interface ITransportadorDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransportadorBO As TransportadorBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransportadorBO As TransportadorBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Integer	
	''' <summary>
	''' Looks the carrier up by the String CdCgcCpf, passed ByVal, instead of the Integer CdPessoa
	''' key.
	''' </summary>
	Function _obterTransportadorPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String) As System.Data.Common.DbDataReader
	Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader
	Sub _IncluirPessoa(ByRef BDados As BancoDeDados, ByRef TransportadorBO As TransportadorBO)
	Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef TransportadorBO As TransportadorBO)
	Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer)
	Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean
End Interface
