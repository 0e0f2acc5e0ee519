''' <summary>
''' Declares data access for a link table whose rows are identified by three values together: the
''' user company code, a Byte receipt-type code and an Integer sale-type code. _obter, _excluir,
''' _existe and _obterNoCheckSum all take the full triple. _consultar accepts any subset of it as
''' optional filters, each defaulting to 0. Writes and row checksums go through a
''' TipoRecebimentoAceitoEmTipoVendaBO.
''' </summary>
Public Interface ITipoRecebimentoAceitoEmTipoVendaDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' CdTipoRecebimento is a Byte in every member of this contract, so a receipt-type code above
	''' 255 cannot be passed anywhere here.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoVenda As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) As Boolean
End Interface
