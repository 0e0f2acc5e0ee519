' Declares data access for BandeiraEDIBO records. Apart from the filtered _consultar and the
' BO-taking _incluir and _alterar, its calls take BDados alone and no key.
Imports System.Data.Common

Public Interface IBandeiraEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional IdBandeira As Integer = Nothing, Optional ByVal NmBandeira As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraEDIBO As BandeiraEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraEDIBO As BandeiraEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados)

    Function _existe(ByRef BDados As BancoDeDados) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

End Interface
