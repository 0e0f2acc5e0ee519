' Declares Firebird-bound operations for CaixaVendaIntegracaoVO records. _consultar reads by
' CodCxVendas on the FbConnection alone and returns an FbDataReader, while the three writes also
' require the caller's FbTransaction.
Option Explicit On
Option Strict On
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Public Interface ICaixaVenda

    Function _consultar(ByRef Conexao As FbConnection, ByRef CodCxVendas As Integer) As FbDataReader
    Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO)
    Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO)
    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodCxVendas As Integer)

End Interface
