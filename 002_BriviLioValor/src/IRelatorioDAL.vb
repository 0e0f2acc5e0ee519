' Declares the data-access contract for Relatorio rows keyed by CdPessoaUsuaria and CdRelatorio.
' It has a broad filtered lookup and the record and table PAF checksum pairs.
Imports System.Data.Common

Public Interface IRelatorioDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' IcAtivo defaults to -1 instead of 0, so an omitted argument can be told apart from an
	''' explicit value. For example, a caller passing 0 sends 0, while one that leaves it out sends
	''' -1. The string filters default to empty strings, and the two IcUtilizadoSistema flags,
	''' passed by value, default to False.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, Optional ByVal CdUsuario As Integer = 0, Optional ByVal DsAgrupamento As String = "", Optional ByVal DsAplicacao As String = "", Optional ByVal DsRelatorio As String = "", Optional ByVal IcAtivo As Integer = -1, Optional ByVal NmArquivoRelatorio As String = "", Optional ByVal DsLocalRelatorio As String = "", Optional IcUtilizadoSistema01 As Boolean = False, Optional IcUtilizadoSistema05 As Boolean = False) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO) As Boolean

End Interface
