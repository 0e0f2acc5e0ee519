' Declares the data-access contract for ResgateFidelidadeAdministradora rows, keyed by
' CdPessoaUsuaria and CdResgateFidelidadeAdministradora. Beyond the standard members, it adds
' operations addressed by a note, given as CdTipoNF plus NoNota. These operations read an amount,
' update and finalize by sale identification, and locate in-progress rows by program and
' NoAndamento. The added members take their values ByVal, so unlike the key-based members they
' cannot write back into caller variables.
Imports System.Data.Common

Public Interface IResgateFidelidadeAdministradoraDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Takes thirteen filters. DtInicial and DtFinal default to Nothing, so Date.MinValue arrives
	''' when they are omitted. CdTipoNF is an Integer here, unlike the Byte used by the ICMS
	''' register contracts.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal CdResgateFidelidadeAdministradora As Integer = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoRecebimento As Integer = 0, Optional ByVal NoAndamento As Integer = 0, Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DsIdentificacaoRecebimento As String = "", Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing) As DbDataReader
	''' <summary>
	''' Takes a subset of the _consultar filters. It leaves out CdContaAReceber,
	''' CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, NoRecebimento and
	''' DsIdentificacaoRecebimento.
	''' </summary>
	Function _consultarResgateFidelidadeAdministradoraParaCancelar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoAndamento As Integer = 0, Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As Integer
	''' <summary>
	''' Returns a Decimal addressed only by person, note type and note number, with no program or
	''' NoAndamento argument.
	''' </summary>
	Function _obterRecebimentoCashbackbeblueEmAndamentoSeExistir(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal
	''' <summary>
	''' Addresses rows by the three note values plus DsIdentificacaoVenda, and receives NoAndamento,
	''' NoRecebimento and DsMensagemRetorno as its other inputs. _finalizarResgateCashBack uses the
	''' same four addressing values.
	''' </summary>
	Sub _atualizarResgateFidelidadeAdministradora(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsIdentificacaoVenda As String, NoAndamento As Integer, NoRecebimento As Integer, DsMensagemRetorno As String)
	Sub _finalizarResgateCashBack(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsIdentificacaoVenda As String)
	''' <summary>
	''' Narrows by CdProgramaFidelidadeAdministradora as well as the note, and returns a reader, so
	''' several rows may come back. The next member adds NoAndamento and returns a single Integer
	''' instead.
	''' </summary>
	Function _consultarTransacaoBeBlueEmAndamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As DbDataReader
	Function _obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoAndamento As Integer) As Integer
End Interface
