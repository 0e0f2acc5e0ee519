' Declares the data-access contract for RecebimentoPorCaixaBO records, identified by
' CdPessoaUsuaria, NoLancamentoCaixaGeral and NoRecebimento in that order. Those three are ByRef
' in the keyed members and optional filters defaulting to 0 in _consultar. The write subs take the
' whole business object. PAF checksums are kept per record through the BO and per table through
' the BancoDeDados alone.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoPorCaixaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoLancamentoCaixaGeral As Integer = 0, _
                        Optional NoRecebimento As Integer = 0) As DbDataReader

    ''' <summary>
    ''' All three keys are Integer, so a call that swaps NoLancamentoCaixaGeral and NoRecebimento
    ''' compiles. The same order holds in _excluir, _existe and _obterNoCheckSum, and naming the
    ''' arguments keeps them straight.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoLancamentoCaixaGeral As Integer, _
                    ByRef NoRecebimento As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoLancamentoCaixaGeral As Integer, _
                 ByRef NoRecebimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoLancamentoCaixaGeral As Integer, _
                     ByRef NoRecebimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoLancamentoCaixaGeral As Integer, _
                              ByRef NoRecebimento As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) As Boolean

End Interface
