' Declares the data-access contract for card reconciliation parameters with one row per
' CdPessoaUsuaria. It offers query, fetch, write, delete, existence and _obterNoCheckSum members.
Imports System.Data.Common

Public Interface IParametroConciliadoraCartaoDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The only filter defaults to 0, so a call with no argument and a call passing 0 are
    ''' indistinguishable.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

End Interface
