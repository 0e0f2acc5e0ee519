''' <summary>
''' Declares data access for a table keyed by a single Byte receipt-type code, with plain reads and
''' writes and no checksum update or validation.
''' </summary>
Public Interface ITipoRecebimentoIntegracaoDAL
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoRecebimento As Byte = 0) As System.Data.Common.DbDataReader
	''' <summary>
	''' Because the key is a Byte, the code is limited to 0 through 255 in every member that takes
	''' it.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As Integer	
End Interface
