' Declares the data-access contract for records keyed by CdAdiantamentoCliente with
' CdPessoaUsuaria. It provides identifier lookup, a filtered query by client, name and date range,
' and keyed get, insert, update, delete, existence and checksum members. Each member takes a
' BancoDeDados first.
Imports System.Data.Common

Public Interface IAdiantamentoClienteDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdPessoaUsuaria defaults to 0 here but is required by _obter; the date range defaults to
    ''' Nothing, which for Date is DateTime.MinValue.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdiantamentoCliente As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmCliente As String = "", Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    ''' <summary>
    ''' The BO is passed ByRef, so an implementation may replace the caller's object reference.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdiantamentoClienteBO As AdiantamentoClienteBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdiantamentoClienteBO As AdiantamentoClienteBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    ''' <summary>
    ''' The checksum comes back as Integer for one keyed record, using the same key pair as _obter
    ''' and _excluir.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdiantamentoCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

End Interface
