''' <summary>
''' Declares data access for a table whose rows are identified by the user company code and an
''' Integer CdTipoSangria together. Single-row reads, deletion, existence and checksum reads take
''' both parts ByRef. Writes and row checksums use a TipoSangriaBO.
''' </summary>
Public Interface ITipoSangriaDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' The name filter defaults to an empty string. IcAtivo is an Integer defaulting to -1 rather
	''' than a Boolean, so it can hold a state other than active or inactive.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoSangria As Integer = 0, Optional ByVal NmTipoSangria As String = "", Optional ByVal IcAtivo As Integer = - 1) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO) As Boolean
End Interface
