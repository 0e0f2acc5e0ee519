''' <summary>
''' Declares data access for receipt types keyed by user company and type code. Beyond the usual
''' members, it offers queries that pick receipt types by sale type and OrigemRecebimento, classify
''' a single type, return a generic TEF type as an Integer, and list types with pending sangria for
''' one cashier. Single-row questions return Boolean or Integer, and list-style queries return a
''' DbDataReader that the caller must close. _consultar takes the type code as a Byte, while _obter,
''' _excluir, _existe and the classifiers take it as an Integer.
''' </summary>
Public Interface ITipoRecebimentoDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' There are thirteen optional filters. Codes and numbers default to 0 and text to an empty
	''' string. The four flags are Integer defaulting to -1, so they can carry a state distinct from
	''' 0 and 1.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdAdministradoraFidelidade As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdGrupoTipoRecebimento As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal DsCadastroECF As String = "", Optional ByVal NmTipoRecebimento As String = "", Optional ByVal NoTipoPagamento As Byte = 0, Optional ByVal NoTipoVencimento As Byte = 0, Optional ByVal FlPermitidoTroco As Integer = - 1, Optional ByVal FlDisParaSuprimento As Integer = - 1, Optional ByVal IcAceitoPOS As Integer = - 1, Optional ByVal IcDisponivelNaCobranca As Integer = - 1) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO) As Boolean
	''' <summary>
	''' CdTipoVenda and the OrigemRecebimento value are ByVal, while the user code is ByRef, so only
	''' the user code can be changed for the caller.
	''' </summary>
	Function _verificarQtTipoDeRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, ByVal NoOrigemRecebimento As Comum.Enumerador.OrigemRecebimento) As System.Data.Common.DbDataReader
	Function _obterTipoRecebimento(ByRef BDados As BancoDeDados, ByVal DsTipoRecebimento As String, ByRef CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, ByVal NoOrigemRecebimento As Comum.Enumerador.OrigemRecebimento) As System.Data.Common.DbDataReader
	''' <summary>
	''' This overload takes only the user code. Visual Basic picks it when the description, sale
	''' type and origin are omitted, because the other overload requires all three.
	''' </summary>
	Function _obterTipoRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
	Function _verificarSeTipoRecebimentoEChequeTroco(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean
	Function _verificarSeTipoRecebimentoECartaFrete(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean	
	Function _verificarSeTipoRecebimentoEHaverRecebido(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean	
	Function _verificarSeTipoRecebimentoEHaverEmitido(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean	
	''' <summary>
	''' Returns a plain Integer rather than a reader. The authorization mode is ByRef, so the
	''' caller's variable may be rewritten.
	''' </summary>
	Function _obterTipoRecebimentoGenericoTEF(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoAutorizacaoRecebimento As Integer) As Integer
	Function _consultarTipoRecebimentoComSangriaPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader
End Interface
