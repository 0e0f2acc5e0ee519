' Declares the data-access contract for RecebimentoPorLanCcPessoaBO records, keyed by five values:
' CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa and NoRecebimento. The keyed
' members take them ByRef in that order. _consultar takes each as an optional filter, with
' Integers defaulting to 0 and DtLancamento to Date.MinValue. PAF checksums are kept per record
' through the BO and per table through the BancoDeDados alone.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoPorLanCcPessoaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Here CdPessoa comes before CdPessoaUsuaria, whereas the sibling interfaces usually put
    ''' CdPessoaUsuaria first. Both are Integer, so a positional call copied from another DAL
    ''' compiles with the two values swapped.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoa As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DtLancamento As Date = #12:00:00 AM#, _
                        Optional NoLancamentoCcPessoa As Integer = 0, _
                        Optional NoRecebimento As Integer = 0) As DbDataReader

    ''' <summary>
    ''' DtLancamento is part of the key passed here, so a lookup needs the date as well as
    ''' NoLancamentoCcPessoa and NoRecebimento. Those two numbers are adjacent Integers.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoa As Integer, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef DtLancamento As Date, _
                    ByRef NoLancamentoCcPessoa As Integer, _
                    ByRef NoRecebimento As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoa As Integer, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef DtLancamento As Date, _
                 ByRef NoLancamentoCcPessoa As Integer, _
                 ByRef NoRecebimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoa As Integer, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef DtLancamento As Date, _
                     ByRef NoLancamentoCcPessoa As Integer, _
                     ByRef NoRecebimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoa As Integer, _
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef DtLancamento As Date, _
                              ByRef NoLancamentoCcPessoa As Integer, _
                              ByRef NoRecebimento As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) As Boolean

End Interface
