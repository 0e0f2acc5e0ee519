' Declares the same four operations for ReducaoZAliqIntegracaoVO data. Reads by CodReducao need
' only the FbConnection, while _incluir, _alterar and _excluir also need the caller's
' FbTransaction.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Public Interface IReducaoZAliq

    Function _consultar(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbDataReader

    Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZAliqIntegracaoVO As ReducaoZAliqIntegracaoVO)

    Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZAliqIntegracaoVO As ReducaoZAliqIntegracaoVO)

    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodReducao As Integer)

End Interface
