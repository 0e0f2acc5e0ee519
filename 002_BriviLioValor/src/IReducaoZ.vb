' Declares lookup, insert, update and delete of ReducaoZIntegracaoVO data by CodReducao on a raw
' FbConnection. The three write subs also require an FbTransaction, while _consultar takes none
' and returns an FbDataReader the caller must close.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Public Interface IReducaoZ
    Function _consultar(ByRef Conexao As FbConnection, _
                        ByRef CodReducao As Integer) As FbDataReader

    Sub _incluir(ByRef Conexao As FbConnection, _
                ByRef FbTransacao As FbTransaction, _
                ByRef ReducaoZIntegracaoVO As ReducaoZIntegracaoVO)

    Sub _alterar(ByRef Conexao As FbConnection, _
                ByRef FbTransacao As FbTransaction, _
                ByRef ReducaoZIntegracaoVO As ReducaoZIntegracaoVO)

    Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, _
                 ByRef CodReducao As Integer)

End Interface
