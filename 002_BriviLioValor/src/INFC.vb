' Declares Firebird access for NFC records through FbConnection directly rather than through
' BancoDeDados. Reads need only a connection, while writes also take a caller-owned FbTransaction
' to commit or roll back.
Imports FirebirdSql.Data.FirebirdClient

Public Interface INFC

    ''' <summary>
    ''' The returned FbDataReader keeps the connection busy until the caller closes it.
    ''' </summary>
    Function _consultar( _
        ByRef Conexao As FbConnection _
        , ByRef CODNFC As Integer _
        ) _
        As FbDataReader

    Sub _incluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef VendaNotaSaidaIntegracaoVO As Comum.VendaNotaSaidaIntegracaoVO _
        )

    Sub _alterar( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef VendaNotaSaidaIntegracaoVO As Comum.VendaNotaSaidaIntegracaoVO _
        )

    Sub _excluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef CODNFC As Integer _
        )
End Interface
