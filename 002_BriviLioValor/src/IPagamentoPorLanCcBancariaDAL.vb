' Declares the data-access contract for payment records keyed by CdPagamento, CdPessoaUsuaria and
' NoLanCcBancaria. It has the same read, write, existence and checksum members as the other
' payment contracts, each taking BancoDeDados ByRef first. It adds three members that insert, sum
' and delete entries addressed by user and payment code alone.
Imports System.Data.Common

Public Interface IPagamentoPorLanCcBancariaDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional NoLanCcBancaria As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) As Boolean

    ''' <summary>
    ''' These three members take CdPessoaUsuaria before CdPagamento, the reverse of the keyed
    ''' members above, and pass both ByVal. Because both are Integer, swapped arguments still
    ''' compile, so callers must keep this order.
    ''' </summary>
    Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPagamento As Integer)

    ''' <summary>
    ''' The total is returned as Decimal, so summing amounts avoids binary floating-point rounding.
    ''' </summary>
    Function _consultarSomarLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPagamento As Integer) As Decimal

    Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPagamento As Integer)

#End Region

End Interface
