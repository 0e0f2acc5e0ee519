' Declares the data-access contract for MensagemModuloSistema records, addressed by NmComputador
' and NmModuloSistema rather than a numeric code. The generic get, delete, existence and checksum
' members take only the handle. Message work goes through a queue read, a reply and a delete that
' add DsMensagem to the name pair. PAF checksum pairs and module-wide include and delete calls
' complete it.
Imports System.Data.Common

Public Interface IMensagemModuloSistemaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
	''' <summary>
	''' The names default to empty strings and IcConcluido to -1.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmComputador As String = "", Optional ByVal NmModuloSistema As String = "", Optional ByVal IcConcluido As Integer = - 1) As DbDataReader
	''' <summary>
	''' Takes no key values, and neither do _excluir, _existe and _obterNoCheckSum.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados) As DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO)
	Sub _excluir(ByRef BDados As BancoDeDados)
	Function _existe(ByRef BDados As BancoDeDados) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
	Function _obterFilaDeMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String) As DbDataReader
	''' <summary>
	''' Uses the same computer, module and message strings as _excluirMensagem, and adds
	''' DsRespostaMensagem. All are ByRef.
	''' </summary>
	Sub _responderMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String, ByRef DsRespostaMensagem As String)
	Sub _excluirMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String)
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO) As Boolean

	Sub _incluirMensagemModuloSistema(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoTanque As Integer)
	''' <summary>
	''' Takes only NmModuloSistema, while _excluirMensagem also needs the computer name and message
	''' text.
	''' </summary>
	Sub _ExcluirMensagemModuloSistema(ByRef BDados As BancoDeDados, ByVal NmModuloSistema As String)
	
End Interface
