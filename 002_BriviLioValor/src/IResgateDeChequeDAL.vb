' Declares the data-access contract for ResgateDeCheque rows keyed by CdPessoaUsuaria and
' CdResgateDeCheque. It includes the PAF checksum pairs and two members that read and set a state
' on a receipt identified by NoRecebimento.
Imports System.Data.Common

Public Interface IResgateDeChequeDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' DtResgateCheque defaults to Nothing, which is Date.MinValue. VlRecebimento defaults to 0,
	''' and NmPessoa defaults to an empty string.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdResgateDeCheque As Integer = 0, Optional ByVal DtResgateCheque As Date = Nothing, Optional ByVal VlRecebimento As Decimal = 0, Optional ByVal NmPessoa As String = "") As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO) As Boolean
	''' <summary>
	''' Returns a Boolean for the receipt given by CdPessoaUsuaria and NoRecebimento. Both are
	''' ByVal, so unlike the ByRef keys above, the caller's variables are never changed.
	''' </summary>
	Function _consutarSituacaoRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer) As Boolean
	''' <summary>
	''' Takes the same receipt pair as _consutarSituacaoRecebimento, plus the IcDepositado flag, all
	''' by value.
	''' </summary>
	Sub _atualizarSituacaoRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer, ByVal IcDepositado As Boolean)
End Interface
