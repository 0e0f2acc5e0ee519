' Declares the data-access contract for records keyed by CdPagamento, CdPessoaUsuaria and
' NoDespesa, with query, read, write, existence, checksum and PAF checksum members.
Imports System.Data.Common

Public Interface IPagamentoDeDespesaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoDespesa As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The key order here is CdPagamento, CdPessoaUsuaria, NoDespesa, but
    ''' IPagamentoDAL._consultarPagamentoDeDespesa takes CdPessoaUsuaria first. Both are Integer, so
    ''' reusing a positional call between them silently swaps the two values.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO) As Boolean

End Interface
