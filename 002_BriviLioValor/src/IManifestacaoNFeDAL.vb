' Declares the data-access contract for ManifestacaoNFe records, keyed by CdPessoaUsuaria and
' NoNsu, with one extra existence check by DsChaveNfe. Every member takes the BancoDeDados handle
' first. Reads come back as a DbDataReader, which is why System.Data.Common is imported, and
' writes take a whole ManifestacaoNFeBO. Besides create, read, update and delete, it adds NSU
' queries and PAF checksum calls that come in update and validate pairs at record and table level.
Imports System.Data.Common

Public Interface IManifestacaoNFeDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' The caller can omit any filter. Codes and numbers then default to 0 and text to an empty
  ''' string, except IcFoiBaixadoXml and NoTipoEvento, which default to -1. Both emission bounds
  ''' default to #12:00:00 AM#, which in VB is midnight of 1 January 0001.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoNsu As Int32 = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsCnpjOuCpf As String = "", Optional ByVal HrEmissaoInicial As DateTime = #12:00:00 AM#, Optional ByVal HrEmissaoFinal As DateTime = #12:00:00 AM#, Optional ByVal IcFoiBaixadoXml As Integer = - 1, Optional ByVal NmPessoaEmitente As String = "", Optional ByVal NoNota As Int32 = 0 , Optional ByVal NoSituacaoNfe As Int32 = 0 , Optional ByVal NoTipoEvento As Int32 = -1, Optional NoTipoOperacao As Int32 = 0 ) As DbDataReader
  ''' <summary>
  ''' Uses the same two ByRef key parameters as _excluir, _existe and _obterNoCheckSum, so one key
  ''' pair serves all four calls. Because they are ByRef, an implementation may overwrite the
  ''' caller's variables.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ManifestacaoNFeBO As ManifestacaoNFeBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ManifestacaoNFeBO As ManifestacaoNFeBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As Boolean
  ''' <summary>
  ''' Takes DsChaveNfe in place of NoNsu, so existence can be tested without the NSU.
  ''' </summary>
  Function _existePelaChave(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As string) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As Integer

	''' <summary>
	''' Scoped by CdPessoaUsuaria, which is passed ByVal here.
	''' </summary>
	Function _obterUltimoNsu(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Int32
	''' <summary>
	''' Takes no CdPessoaUsuaria, and BDados is ByVal, so the caller's handle variable cannot be
	''' replaced.
	''' </summary>
	Function _obterMenorNsuParaSavalNoBanco(ByVal BDados As BancoDeDados) As Int32

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ManifestacaoNFeBO As ManifestacaoNFeBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ManifestacaoNFeBO As ManifestacaoNFeBO) As Boolean

	''' <summary>
	''' Like _atualizarUltimoNSUEmpresaUsuaria below, it takes the handle ByVal and the user code
	''' ByVal.
	''' </summary>
	Function _obterMenorNsuSemBaixarXml(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Integer
	Sub _atualizarUltimoNSUEmpresaUsuaria(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNSU As Integer)

End Interface
