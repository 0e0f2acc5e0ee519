' Promotion rows are found by user-person code and promotion code. The standard CRUD members are
' joined by checksum update and validation at both record and table level.
Imports System.Data.Common

Partial Public Interface IPromocaoDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The two Integer flags default to -1 instead of 0. The product, promotion and user-person
    ''' codes default to 0, and the coupon text defaults to an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdPromocao As Integer = 0, Optional ByVal DsTextoCupomPromocao As String = "", Optional ByVal IcImprimirUmaUnidadePorRelatorio As Integer = -1, Optional ByVal IcPagarMultiplosBrindes As Integer = -1) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As Integer
    ''' <summary>
    ''' The checksum update takes the whole PromocaoBO ByRef, so the implementation has the full
    ''' record and not just its key.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO) As Boolean
#End Region


End Interface
