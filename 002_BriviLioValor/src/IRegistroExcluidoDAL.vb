' Declares the data-access contract for RegistroExcluido rows, with RegistroExcluidoBO carrying
' the data for inserts, updates and record checksums.
Imports System.Data.Common

Public Interface IRegistroExcluidoDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' No member here takes key or filter arguments. _consultar, _obter, _excluir, _existe and
	''' _obterNoCheckSum receive only BDados, so what they act on is decided inside the
	''' implementation or by the BancoDeDados passed in.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO)

	Sub _excluir(ByRef BDados As BancoDeDados)

	Function _existe(ByRef BDados As BancoDeDados) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO) As Boolean

End Interface
