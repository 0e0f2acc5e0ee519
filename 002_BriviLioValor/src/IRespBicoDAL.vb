' Declares the data-access contract for RespBico rows keyed by CdBico, CdCaixa, CdPessoaUsuaria
' and DtRespBico. It includes the PAF checksum pairs and one extra update that takes closing
' readings and a quantity.
Imports System.Data.Common

Public Interface IRespBicoDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtRespBico As Date = Nothing) As DbDataReader

	''' <summary>
	''' CdBico is a Byte here and in _excluir, _existe and _obterNoCheckSum, which limits it to 0
	''' through 255.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtRespBico As Date) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtRespBico As Date)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtRespBico As Date) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtRespBico As Date) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO) As Boolean
	''' <summary>
	''' This member types CdBico as Integer, while the key members use Byte. A Byte variable widens
	''' into it, but a value such as 300, which this signature accepts, could not be passed to
	''' _obter. All arguments are passed by value.
	''' </summary>
	Sub _alterarRespBico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, CdCaixa As Integer, DtRespBico As Date, NoEncerranteEletronicoFechamento As Decimal, NoEncerranteMecanicoFechamento As Decimal, QtVenda As Decimal)
End Interface
