' Declares the data-access contract for boleto parameters with one row per CdPessoaUsuaria. It
' covers query, fetch, insert, update, delete, existence and _obterNoCheckSum, all through a
' BancoDeDados passed ByRef.
Imports System.Data.Common

Public Interface IParametroBoletoDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Both filters default to 0, so an omitted filter matches an explicit zero.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdTipoRecebimentoBaixaBoleto As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroBoletoBO As ParametroBoletoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroBoletoBO As ParametroBoletoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

End Interface
