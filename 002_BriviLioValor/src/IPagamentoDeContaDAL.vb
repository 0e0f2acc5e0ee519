' Declares the data-access contract for records keyed by CdPagamento, CdPessoaUsuaria and
' NoContasAPagar, in that order for _obter, _excluir, _existe and _obterNoCheckSum. It has the
' standard PAF checksum members and two lookups that start from CdPessoaUsuaria instead.
Imports System.Data.Common

Public Interface IPagamentoDeContaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdFuncionario comes first among the optional filters and is not part of the key, so a
    ''' positional call shifts every key filter by one. Named arguments avoid this.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdFuncionario As Integer = 0, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoContasAPagar As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoDeContaBO As PagamentoDeContaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoDeContaBO As PagamentoDeContaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeContaBO As PagamentoDeContaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeContaBO As PagamentoDeContaBO) As Boolean
    ''' <summary>
    ''' Has the same signature as the member of this name in IPagamentoDAL, with CdPessoaUsuaria
    ''' first and both arguments by value.
    ''' </summary>
    Function _obterQuantidadePagamentoMesmoLancamentoBancario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPagamento As Integer) As Integer
    Function _consultarPagamentPorConta(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As DbDataReader

End Interface
