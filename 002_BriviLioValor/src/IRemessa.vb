' Declares persistence for RemessaIntegracaoVO using the Firebird client types directly instead of
' BancoDeDados. Reads need only an FbConnection, while each write also takes an FbTransaction
' supplied by the caller.
Imports fbd = FirebirdSql.Data.FirebirdClient

Public Interface IRemessa

	Function _consultar(ByRef Conexao As fbd.FbConnection, ByRef Id As Integer) As fbd.FbDataReader

	Sub _incluir(ByRef Conexao As fbd.FbConnection, ByRef FbTransacao As fbd.FbTransaction, ByRef RemesaIntegracaoVO As Comum.RemessaIntegracaoVO)

	Sub _alterar(ByRef Conexao As fbd.FbConnection, ByRef FbTransacao As fbd.FbTransaction, ByRef RemessaIntegracaoVO As Comum.RemessaIntegracaoVO)

	Sub _excluir(ByRef Conexao As fbd.FbConnection, ByRef FbTransacao As fbd.FbTransaction, ByRef Id As Integer)

End Interface
