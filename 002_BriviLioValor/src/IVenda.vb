' Declares sale-integration access that works directly on Firebird connections instead of
' BancoDeDados. A sale is identified by CdPessoaUsuaria, DtEmissao, NoCupomFiscal and
' NoImpressora. _consultar needs only the connection, while _incluir, _alterar and _excluir also
' take an FbTransaction, so the caller controls commit and rollback across several calls.
Imports BriviLio.Valor.Comum
Public Interface IVenda

    ''' <summary>
    ''' NoImpressora is a Byte, so printer numbers are limited to 0 through 255.
    ''' </summary>
    Function _consultar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef DtEmissao As Date,
                         ByRef NoCupomFiscal As Integer,
                         ByRef NoImpressora As Byte,
                         ByVal CdTipoKardex As Integer) As FirebirdSql.Data.FirebirdClient.FbDataReader

    Sub _incluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef VendaIntegracaoVO As VendaIntegracaoVO)

    Sub _alterar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef VendaIntegracaoVO As VendaIntegracaoVO)

    Sub _excluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte)

End Interface
