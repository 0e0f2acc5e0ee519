' Declares the data-access contract for stock inventory records, addressed by the pair
' CdInventarioDeEstoque and CdPessoaUsuaria. Each member takes the shared BancoDeDados first.
' Lookups hand back a DbDataReader that the caller reads and closes, since an open reader ties up
' its connection. Writes take a whole InventarioDeEstoqueBO, and checksum members come as record
' and table pairs, each with an update and a validate form.
Imports System.Data.Common

Public Interface IInventarioDeEstoqueDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' An omitted date bound arrives as # 12:00:00 AM #, which VB reads as midnight of 1/1/0001,
	''' the same value as Date.MinValue. An implementation therefore cannot tell an omitted bound
	''' from that explicit date.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdInventarioDeEstoque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal HrGeracaoInicial As Date = # 12:00:00 AM #, Optional ByVal HrGeracaoFinal As Date = # 12:00:00 AM #) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO) As Boolean

End Interface
