' Declares the data-access contract for records identified by NoRelease and NoVersao, with query,
' read, write, existence and checksum members plus the four PAF checksum members.
Imports System.Data.Common

Public Interface IPAFECFDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters are Integers in the same order as the key. An omitted one arrives as 0, which
    ''' cannot be told from an explicit 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional NoRelease As Integer = 0, Optional NoVersao As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The key members take NoRelease and NoVersao ByRef, so an implementation may overwrite the
    ''' caller's variables.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoRelease As Integer, ByRef NoVersao As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PAFECFBO As PAFECFBO) As Boolean

End Interface
