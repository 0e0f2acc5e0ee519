' Declares the data-access contract for RecebimentoFiscalBO records, identified by CdPessoaUsuaria
' and NoRecebimentoFiscal in _obter, _excluir, _existe and _obterNoCheckSum. _consultar takes the
' same two as optional filters defaulting to 0, and _incluir and _alterar take the business object
' ByRef. Unlike several sibling interfaces, it declares no PAF checksum members.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoFiscalDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoRecebimentoFiscal As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoRecebimentoFiscal As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoFiscalBO As RecebimentoFiscalBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoFiscalBO As RecebimentoFiscalBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoRecebimentoFiscal As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoRecebimentoFiscal As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoRecebimentoFiscal As Integer) As Integer

End Interface
