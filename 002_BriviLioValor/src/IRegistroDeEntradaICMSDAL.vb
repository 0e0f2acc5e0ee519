' Declares the data-access contract for RegistroDeEntradaICMS rows. It covers identifier lookup,
' filtered and single-row reads, insert, update, delete, existence, checksum members, and a member
' that generates entries from an entry number. Every member receives a BancoDeDados, so the caller
' supplies the database context and implementations work through it. Reads come back as the
' provider-neutral DbDataReader, which the caller iterates.
Imports System.Data.Common

Public Interface IRegistroDeEntradaICMSDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Each filter defaults to 0, so an omitted argument and an explicit 0 reach the implementation
	''' as the same value. NoEntrada is accepted here but is not part of the eight-value set that
	''' the single-row members take.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscal As Integer = 0, Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0, Optional ByVal NoEntrada As Integer = 0) As DbDataReader

	''' <summary>
	''' _obter, _excluir, _existe and _obterNoCheckSum share these eight ByRef parameters in this
	''' order, so a change to the set must be made in all four and in every implementation. ByRef
	''' lets an implementation write back into the caller's variables. CdTipoNF is a Byte, limiting
	''' it to 0 through 255.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As Boolean

	''' <summary>
	''' Unlike the other members, BDados and both numbers are passed ByVal here. The implementation
	''' therefore cannot replace the caller's BancoDeDados reference or change the caller's
	''' variables.
	''' </summary>
	Sub _gerarRegistroDeEntrada(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)

End Interface
