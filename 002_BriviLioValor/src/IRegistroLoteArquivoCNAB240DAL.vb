' Declares the data-access contract for RegistroLoteArquivoCNAB240 rows, identified by four
' integers: CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria and
' NoRegistroLoteArquivoCNAB240. It offers lookup, read, insert, update, delete, existence and
' checksum reading. It has no PAF checksum update or validation members, so implementations need
' not provide them.
Imports System.Data.Common

Public Interface IRegistroLoteArquivoCNAB240DAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' All four filters default to 0. They are the same four values, in the same order, that
	''' _obter, _excluir, _existe and _obterNoCheckSum require ByRef.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdArquivoCNAB240 As Integer = 0, Optional ByVal CdLoteArquivoCNAB240 As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoRegistroLoteArquivoCNAB240 As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As Integer

End Interface
