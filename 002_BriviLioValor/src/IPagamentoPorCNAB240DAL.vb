' Declares the data access contract for payment records in CNAB240 file batches: every member
' takes the BancoDeDados by reference, reads return a DbDataReader, and writes take a whole
' PagamentoPorCNAB240BO.
Imports System.Data.Common

''' <summary>
''' The key has five Integer parts, so a misordered call compiles. This interface has no PAF
''' checksum members.
''' </summary>
Public Interface IPagamentoPorCNAB240DAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Here the key parts are optional ByVal filters that default to 0, so callers can pass any
    ''' subset by name. The returned reader is forward-only.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdArquivoCNAB240 As Integer = 0, Optional CdLoteArquivoCNAB240 As Integer = 0, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoRegistroLoteArquivoCNAB240 As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The order is CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria,
    ''' NoRegistroLoteArquivoCNAB240. All five are ByRef.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As DbDataReader
    ''' <summary>
    ''' Both writes take the business object ByRef, so an implementation may replace the caller's
    ''' reference.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO)
    ''' <summary>
    ''' Takes the same key order as _obter; named arguments keep the parts from being silently
    ''' swapped.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As Boolean
    ''' <summary>
    ''' Returns an Integer for one full five-part key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As Integer

End Interface
