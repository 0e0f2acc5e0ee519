' Declares data access for BDBO records keyed by IdBD, with a query filtered by IdBD, IdCliente or
' NmFantasiaCliente and a separate _consultarImpostoIBPT read that takes no filter.
Imports System.Data.Common

Public Interface IBDDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Defaults are written as 0 and "" here, the same values that Nothing gives for these types.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdBD As Integer = 0, _
                        Optional ByVal IdCliente As Integer = 0, _
                        Optional ByVal NmFantasiaCliente As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BDBO As BDBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BDBO As BDBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdBD As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdBD As Integer) As Integer

    Function _consultarImpostoIBPT(ByRef BDados As BancoDeDados) As DbDataReader

End Interface
