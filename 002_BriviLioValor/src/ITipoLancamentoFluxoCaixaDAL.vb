Option Strict On
Option Explicit On

Imports System.Data.Common

''' <summary>
''' Data-access contract for TipoLancamentoFluxoCaixaBO records keyed by CdPessoaUsuaria and
''' CdTipoLancamentoFluxoCaixa. Fetch, delete, existence and checksum lookup repeat that pair, and
''' there are no PAF checksum members.
''' </summary>
Public Interface ITipoLancamentoFluxoCaixaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' Query also accepts CdContaGerencial and DsTipoLancamentoFluxoCaixa, which are not part
		''' of the two-part key used by fetch, delete and existence.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DsTipoLancamentoFluxoCaixa As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As Integer
End Interface
