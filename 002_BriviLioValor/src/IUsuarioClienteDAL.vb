' Declares only the standard data-access members for UsuarioCliente records. The key has three
' parts: CdCliente, CdPessoaUsuaria and DsEmail. _obter, _excluir, _existe and _obterNoCheckSum
' all require all three parts.
Imports System.Data.Common

Public Interface IUsuarioClienteDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Here the same three key parts are optional, defaulting to 0 or an empty string, so a query
    ''' can be run on any subset of them.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional DsEmail As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsEmail As String) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsEmail As String)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsEmail As String) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsEmail As String) As Integer

#End Region

End Interface
