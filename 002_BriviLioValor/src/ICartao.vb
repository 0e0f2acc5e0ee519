' Mirrors ICaixaVenda for CartaoIntegracaoVO records keyed by CodVendCartao. The read needs only
' the FbConnection and returns an FbDataReader, while each write also takes the caller's
' FbTransaction, all ByRef.
Option Explicit On
Option Strict On
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Public Interface ICartao

    Function _consultar(ByRef Conexao As FbConnection, ByRef CodVendCartao As Integer) As FbDataReader
    Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CartaoIntegracaoVO As CartaoIntegracaoVO)
    Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CartaoIntegracaoVO As CartaoIntegracaoVO)
    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodVendCartao As Integer)

End Interface
