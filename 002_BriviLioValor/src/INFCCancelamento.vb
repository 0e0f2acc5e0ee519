' Declares Firebird access for NFC cancellation records. Reads take only a connection, while
' writes also take an FbTransaction, so commit and rollback stay with the caller.
Imports FirebirdSql.Data.FirebirdClient

Public Interface INFCCancelamento

    ''' <summary>
    ''' The FbDataReader is returned open, and the caller must close it before reusing the
    ''' connection.
    ''' </summary>
    Function _consultar( _
        ByRef Conexao As FbConnection _
        , ByRef CODNFCancelamento As Integer _
        ) _
        As FbDataReader

    Sub _incluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef NotaSaidaCanceladaIntegracaoVO As Comum.NotaSaidaCanceladaIntegracaoVO _
        )

    Sub _alterar( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef NotaSaidaCanceladaIntegracaoVO As Comum.NotaSaidaCanceladaIntegracaoVO _
        )

    Sub _excluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef CODNFCANCELAMENTO As Integer _
        )
End Interface
