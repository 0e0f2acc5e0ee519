' Declares the data-access contract for MDF-e seal records, addressed by CdPessoaUsuaria, the seal
' text DsLacreMDFe and NoMDFe. It declares lookup, write, existence and checksum-number members
' but no PAF update or validate pair.
Imports System.Data.Common

Public Interface ILacresMDFeDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsLacreMDFe As String = "", Optional ByVal NoMDFe As Integer = 0) As DbDataReader

	''' <summary>
	''' DsLacreMDFe is a String and part of the key, so seals are matched by their text together
	''' with the user and MDF-e number.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef LacresMDFeBO As LacresMDFeBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef LacresMDFeBO As LacresMDFeBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As Integer

End Interface
