' Declares Firebird data access for records keyed by user, emission date, fiscal coupon and
' printer number. _consultar reads on the bare connection, while each write runs inside the
' caller's transaction.
Option Explicit On
Option Infer On
Imports FirebirdSql.Data.FirebirdClient

Imports System.Data.Common

Public Interface IAReceberEnvia

    Function _consultar(ByRef Conexao As FbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As FbDataReader
    Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef AReceberEnviaIntegracaoVO As Comum.AReceberEnviaIntegracaoVO)
    Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef AReceberEnviaIntegracaoVO As Comum.AReceberEnviaIntegracaoVO)
    ''' <summary>
    ''' Deletion uses one code, CODRCB, not the four-part key the query takes.
    ''' </summary>
    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CODRCB As Integer)

End Interface
