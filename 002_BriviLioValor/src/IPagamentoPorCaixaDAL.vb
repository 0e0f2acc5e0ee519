' Declares the data-access contract for payment records keyed by four values: CdPagamento,
' CdPessoaUsuaria, DtLancamento and NoLancamentoCaixaGeral. Every member takes the BancoDeDados
' wrapper ByRef as its first argument. Reads come back as a DbDataReader, and writes take a
' PagamentoPorCaixaBO. Besides _obterNoCheckSum, the checksum members form record and table pairs,
' each with an update and a validate.
Imports System.Data.Common

Public Interface IPagamentoPorCaixaDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Each filter defaults to Nothing, which makes the Integers 0 and the Date 1/1/0001. An
    ''' implementation therefore cannot tell an omitted filter from an explicit zero or that date.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DtLancamento As Date = Nothing, Optional NoLancamentoCaixaGeral As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO) As Boolean

#End Region

End Interface
