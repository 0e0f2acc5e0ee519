' Declares data access for ClienteBO records keyed by IdCliente, with a query filtered by id,
' CdCnpjOucCpf, NmApelido, NmCliente or NoSituacao.
Imports System.Data.Common

Public Interface IClienteDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' NoSituacao defaults to -1 rather than 0, so a caller can pass 0 as a real filter value and
    ''' still be told apart from omission.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional IdCliente As Integer = Nothing, _
                        Optional ByVal CdCnpjOucCpf As String = "", Optional ByVal NmApelido As String = "", _
                        Optional ByVal NmCliente As String = "", _
                        Optional ByVal NoSituacao As Integer = -1) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As Integer

End Interface
