' Declares only the standard data-access members for VeiculoTransportador records, keyed by one
' Integer, CdVeiculoTransportador. Each member takes the caller's BancoDeDados first; reads return
' a DbDataReader and writes take a whole VeiculoTransportadorBO.
Imports System.Data.Common

Public Interface IVeiculoTransportadorDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Both filters are optional, defaulting to 0 and an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdVeiculoTransportador As Integer = 0, Optional DsPlaca As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef VeiculoTransportadorBO As VeiculoTransportadorBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef VeiculoTransportadorBO As VeiculoTransportadorBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As Integer

#End Region

End Interface
