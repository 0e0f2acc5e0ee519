' Declares reads and writes of ReducaoZPgtosIntegracaoVO data keyed by CodReducao. Callers pass
' their own FbConnection, plus an FbTransaction for _incluir, _alterar and _excluir, and must
' close the FbDataReader that _consultar returns.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Public Interface IReducaoZPgtos
    Function _consultar(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbDataReader

    Sub _incluir(ByRef Conexao As FbConnection, _
                  ByRef FbTransacao As FbTransaction, _
                  ByRef ReducaoZPgtosIntegracaoVO As ReducaoZPgtosIntegracaoVO)

    Sub _alterar(ByRef Conexao As FbConnection, _
                  ByRef FbTransacao As FbTransaction, _
                  ByRef ReducaoZPgtosIntegracaoVO As ReducaoZPgtosIntegracaoVO)

    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, _
                 ByRef CodReducao As Integer)
End Interface
