''' <summary>
''' Declares database access for printer parameter rows keyed by four values: CdPessoaUsuaria,
''' DsSerie, NmComputador and NoTipoImpresso. _obter, _excluir, _existe and _obterNoCheckSum each
''' take that same four-part key in the same order. _consultar exposes the four as optional filters,
''' and insert and update go through ParametroImpressoraBO.
''' </summary>
Public Interface IParametroImpressoraDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The Integer defaults to 0 and the three text filters default to empty strings, so any subset
    ''' of filters can be passed by name.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal DsSerie As String = "", _
                               Optional ByVal NmComputador As String = "", _
                               Optional ByVal NoTipoImpresso As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef DsSerie As String, _
                           ByRef NmComputador As String, _
                           ByRef NoTipoImpresso As String) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroImpressoraBO As ParametroImpressoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroImpressoraBO As ParametroImpressoraBO)
    ''' <summary>
    ''' This needs the full four-part key, because the interface offers no member that deletes by
    ''' CdPessoaUsuaria alone.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef DsSerie As String, _
                      ByRef NmComputador As String, _
                      ByRef NoTipoImpresso As String)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef DsSerie As String, _
                         ByRef NmComputador As String, _
                         ByRef NoTipoImpresso As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef DsSerie As String, _
                             ByRef NmComputador As String, _
                             ByRef NoTipoImpresso As String) As Integer

End Interface
