' Declares the data-access contract for payments keyed by CdPagamento and CdPessoaUsuaria. It adds
' queries that extend that key with NoDespesa or NoContaAPagar, or that count payments for one
' CdPagamento.
Imports System.Data.Common

Public Interface IPagamentoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As DbDataReader
    ''' <summary>
    ''' _obter, _excluir, _existe and _obterNoCheckSum put CdPagamento before CdPessoaUsuaria. The
    ''' three extra queries put CdPessoaUsuaria first. Both are Integer, so a positional swap
    ''' compiles unnoticed.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    ''' <summary>
    ''' The order CdPessoaUsuaria, CdPagamento, NoDespesa also differs from
    ''' IPagamentoDeDespesaDAL._obter, which takes CdPagamento, CdPessoaUsuaria, NoDespesa.
    ''' </summary>
    Function _consultarPagamentoDeDespesa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPagamento As Integer, ByRef NoDespesa As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO) As Boolean
    Function _consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    Function _consultarPagamentoDeContasAPagar(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPagamento As Integer, ByRef NoContaAPagar As Integer) As DbDataReader
    Function _obterQuantidadePagamentoMesmoLancamentoBancario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPagamento As Integer) As Integer

End Interface
