' Declares the data-access contract for RegistroDeSaidaICMS rows, parallel to the entry register
' contract. Its single-row key swaps CdPessoa and NoDocumentoFiscal for DtEscrituracao and
' NoDocumentoFiscalInicial. It has no counterpart to _gerarRegistroDeEntrada.
Imports System.Data.Common

Public Interface IRegistroDeSaidaICMSDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' DtEscrituracao defaults to Nothing, which for a VB Date is Date.MinValue rather than a null,
	''' so implementations receive a real date value when the argument is omitted. The numeric
	''' filters default to 0 in the same way.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DtEscrituracao As Date = Nothing, Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscalInicial As Integer = 0, Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0) As DbDataReader

	''' <summary>
	''' The same eight-value key is repeated in _excluir, _existe and _obterNoCheckSum. CdTipoNF is
	''' a Byte, so a caller holding an Integer code must convert it, and a code above 255 cannot be
	''' passed at all.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Integer

	''' <summary>
	''' The record-level checksum pair takes a whole RegistroDeSaidaICMSBO, while the table-level
	''' pair below takes only BDados.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) As Boolean

End Interface
