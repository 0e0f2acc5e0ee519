' Declares the data-access contract for RecebimentoPorLanCcBancariaBO records, keyed by
' CdPessoaUsuaria, NoLanCcBancaria and NoRecebimento. These parameters share their names with the
' keys of ILancCcBancariaDAL and IRecebimentoDAL. The keyed members take them ByRef, and
' _consultar takes them as optional filters defaulting to 0. The write subs take the business
' object, and PAF checksums exist per record (BO) and per table (BancoDeDados only).
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoPorLanCcBancariaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoLanCcBancaria As Integer = 0, _
                        Optional NoRecebimento As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoLanCcBancaria As Integer, _
                    ByRef NoRecebimento As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoLanCcBancaria As Integer, _
                 ByRef NoRecebimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoLanCcBancaria As Integer, _
                     ByRef NoRecebimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoLanCcBancaria As Integer, _
                              ByRef NoRecebimento As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' Validation is split in two. The table-level form needs only the BancoDeDados, while this
    ''' record-level form needs the populated RecebimentoPorLanCcBancariaBO; both return a Boolean.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO) As Boolean

End Interface
