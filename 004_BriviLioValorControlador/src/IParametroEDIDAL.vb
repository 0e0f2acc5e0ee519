''' <summary>
''' Declares data access for EDI parameters: a query by optional card administrator, client or
''' establishment, lookups by a two-part key, insert, update, delete, checksum, and a folder-path
''' lookup.
''' </summary>
Public Interface IParametroEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdAdministradoraCartao As Integer = 0,
                        Optional ByVal IdCliente As Integer = 0,
                        Optional ByVal NoEstabelecimento As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' _obter and _existe locate a row by IdAdministradoraCartao together with NoEstabelecimento,
    ''' both ByVal, while _excluir and _obterNoCheckSum take no key at all.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ParametroEDIBO As ParametroEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ParametroEDIBO As ParametroEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByVal IdAdministradoraCartao As Integer,
                     ByVal NoEstabelecimento As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes NmAdministradoraCartao, a name rather than an id, with NoEstabelecimento, both ByRef,
    ''' and returns the path as a String.
    ''' </summary>
    Function _obterPastaArquivos(ByRef BDados As BancoDeDados,
                                 ByRef NmAdministradoraCartao As String,
                                 ByRef NoEstabelecimento As Integer) As String
End Interface
