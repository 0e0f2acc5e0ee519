' Declares Firebird access for NFC-e inutilization records, keyed by CODInutilizacao. Reads take a
' connection, and writes also take an FbTransaction that the caller commits or rolls back.
Imports FirebirdSql.Data.FirebirdClient

Public Interface INFCEInutilizada

    ''' <summary>
    ''' The open FbDataReader must be closed by the caller.
    ''' </summary>
    Function _consultar( _
        ByRef Conexao As FbConnection _
        , ByRef CODInutilizacao As Integer _
        ) _
        As FbDataReader

    Sub _incluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef NotaSaidaInutilizadaIntegracaoVO As Comum.NotaSaidaInutilizadaIntegracaoVO _
        )

    Sub _alterar( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef NotaSaidaInutilizadaIntegracaoVO As Comum.NotaSaidaInutilizadaIntegracaoVO _
        )

    Sub _excluir( _
        ByRef Conexao As FbConnection _
        , ByRef FbTransacao As FbTransaction _
        , ByRef CODInutilizacao As Integer _
        )
End Interface
