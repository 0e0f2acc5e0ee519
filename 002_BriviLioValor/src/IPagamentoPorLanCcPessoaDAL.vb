' Declares the data-access contract for payment records with a five-part key: CdPagamento,
' CdPessoa, CdPessoaUsuaria, DtLancamento and NoLancamentoCcPessoa. Callers query, fetch, insert,
' update, delete and test existence through BancoDeDados. Checksum members update and validate a
' single PagamentoPorLanCcPessoaBO or the whole table.
Imports System.Data.Common

Public Interface IPagamentoPorLanCcPessoaDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' An omitted filter arrives as 0 for the Integers and as 1/1/0001 for DtLancamento, the same
    ''' values an explicit zero or that date would give.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = Nothing, Optional CdPessoa As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DtLancamento As Date = Nothing, Optional NoLancamentoCcPessoa As Integer = Nothing) As DbDataReader

    ''' <summary>
    ''' The key order here is repeated in _excluir, _existe and _obterNoCheckSum. Four of the five
    ''' parts are Integer, so a call that swaps CdPessoa and CdPessoaUsuaria still compiles.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCcPessoa As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCcPessoa As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCcPessoa As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCcPessoa As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) As Boolean

#End Region

End Interface
