' Declares the data-access contract for stock movement (kardex) records, addressed by CdKardex and
' CdPessoaUsuaria. Beyond lookup, write and checksum members, most remaining members take a user
' plus a starting date, DtInicial, and act on every movement from that date. These cover
' recalculating stock, removing orphaned or duplicated movements and correcting dates. Other
' members return margin reports and loss and purchase figures, as readers or Decimal values.
Imports System.Data.Common

Public Interface IKardexDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' Six optional filters default to 0. CdSisTubulacao is a Byte, so values above 255 raise
	''' OverflowException on conversion before the call.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdKardex As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal CdTipoMovimentoKardex As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

	''' <summary>
	''' Note the parameter order: the user comes before CdKardex here, the reverse of _obter,
	''' _excluir and _existe. Positional arguments must follow this order.
	''' </summary>
	Function _obterQtEstoqueAntesAlteracao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdKardex As Integer) As Integer

	''' <summary>
	''' This cleanup Sub and the reader below it take the same user and DtInicial. Callers can run
	''' the check and the cleanup over the same period.
	''' </summary>
	Sub _excluirKardexSemVenda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)
	Function _conferirCalculoEstoque(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As DbDataReader

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO) As Boolean
	Function _consultarMargemContribuicaoSintetica(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader

	Function _consultarMargemContribuicaoAnalitica(ByRef BDados As BancoDeDados, ByVal DsSerieHD As String, ByVal CdProduto As Integer) As DbDataReader

	''' <summary>
	''' This is the only DtInicial-based member in this interface that returns an Integer. Its
	''' counterparts in the cleanup group are Subs with no result.
	''' </summary>
	Function _atualizaEstoqueKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Integer

	Sub _tirarHoraNoLancamentoDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Sub _excluirAbastecimentoRemanscentePendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Sub _excluirKardexDeLancamentoDuplicidadeNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Sub _excluirRelacaoComKardexDeItemExcluido(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Sub _excluirKardexDeAbastecimentoSemAbastecimentoRelacionado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	''' <summary>
	''' Unlike the other cleanup members, this one takes no DtInicial, so its scope is bounded only
	''' by the user.
	''' </summary>
	Sub _excluirKardexDeTransferenciaSemItemTransferenciaEmbalagem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer)

	Sub _corrigirDataDeMovimentoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Sub _corrigirErrosNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

	Function _vericarSeExisteKardexParaProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Integer
	Function _perdasESobrasDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date) As DbDataReader

	Sub _excluirKardexDasDiferencasDoLmc(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLMC As Date)
	''' <summary>
	''' The total is Decimal and scoped to one product and one DtLmc date, unlike
	''' _perdasESobrasDoKardex, which returns a reader for a whole emission date.
	''' </summary>
	Function _comprasNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As Decimal
End Interface
