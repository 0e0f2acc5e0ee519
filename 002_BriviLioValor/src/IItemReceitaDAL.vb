' Declares the data-access contract for revenue items, addressed by CdPessoaUsuaria, CdSeqReceita
' and NoItemReceita. It follows the same shape as the expense-item interface: lookups returning
' DbDataReader, writes taking an ItemReceitaBO, and record and table checksum pairs. It adds one
' member that returns an item number for a given revenue.
Imports System.Data.Common

Public Interface IItemReceitaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Only the user and CdSeqReceita are passed, without NoItemReceita, so the Integer returned is
	''' computed per revenue record rather than looked up for an existing item.
	''' </summary>
	Function _obterNoItemReceita(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSeqReceita As Integer) As Integer

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqReceita As Integer = 0, Optional ByVal NoItemReceita As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO) As Boolean

End Interface
