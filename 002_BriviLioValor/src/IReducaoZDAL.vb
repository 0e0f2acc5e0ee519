' Declares the data-access contract for ReducaoZBO records through a BancoDeDados, keyed by
' CdPessoaUsuaria, DtMovimento and NoImpressora in that order. IReducaoZ works on a raw
' FbConnection and FbTransaction keyed by CodReducao; this interface instead adds existence,
' checksum-number and PAF checksum members. The write subs take the business object ByRef.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IReducaoZDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Omitted filters arrive as 0 for CdPessoaUsuaria and NoImpressora and as #12:00:00 AM#
    ''' (Date.MinValue) for DtMovimento. NoImpressora is a Byte, limited to 0 to 255.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DtMovimento As Date = #12:00:00 AM#, _
                        Optional NoImpressora As Byte = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef DtMovimento As Date, _
                    ByRef NoImpressora As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ReducaoZBO As ReducaoZBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ReducaoZBO As ReducaoZBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef DtMovimento As Date, _
                 ByRef NoImpressora As Byte)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef DtMovimento As Date, _
                     ByRef NoImpressora As Byte) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef DtMovimento As Date, _
                              ByRef NoImpressora As Byte) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef ReducaoZBO As ReducaoZBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ReducaoZBO As ReducaoZBO) As Boolean

End Interface
