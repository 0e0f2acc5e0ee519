' Declares the data-access contract for RecebivelCartaoBO records, identified by CdPessoaUsuaria
' and CdRecebivelCartao. It has the usual query, get, write, existence and checksum-number members
' over a BancoDeDados passed ByRef.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebivelCartaoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdRecebivelCartao As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdRecebivelCartao As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebivelCartaoBO As RecebivelCartaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebivelCartaoBO As RecebivelCartaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdRecebivelCartao As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdRecebivelCartao As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef CdRecebivelCartao As Integer) As Integer

    ''' <summary>
    ''' Takes CdPessoaUsuaria, DtInicial and DtFinal by value and returns a DbDataReader. There are
    ''' no defaults, so both date bounds must always be supplied, and the caller must close the
    ''' reader.
    ''' </summary>
    Function _conciliacaoRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, _
                                     ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
End Interface
