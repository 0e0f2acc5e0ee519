' Declares the data-access contract for commitment items, addressed by CdCliente, CdPessoaUsuaria,
' IdEmpenho and NoItem. IdEmpenho is a String key and NoItem a Byte. Records travel as
' ItemEmpenhoBO, and lookups return a DbDataReader for the caller to close. Beyond the checksum
' pairs, one member returns a pending quantity as Decimal.
Imports System.Data.Common

Public Interface IItemEmpenhoDAL

	''' <summary>
	''' Unlike the same-named member in sibling interfaces, this identifier lookup is scoped by
	''' user, commitment and client. Callers must supply all three values.
	''' </summary>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As Integer

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdEmpenho As String = "", Optional ByVal NoItem As Byte = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO) As Boolean

	''' <summary>
	''' The result is Decimal rather than Integer, so fractional quantities such as 2.5 survive
	''' without rounding.
	''' </summary>
	Function _consultarQtEmpenhoPendenteProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String) As Decimal
End Interface
