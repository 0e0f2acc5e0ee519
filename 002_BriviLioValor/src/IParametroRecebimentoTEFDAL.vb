''' <summary>
''' Declares database access for TEF receipt parameter rows keyed by CdPessoaUsuaria, NmAdquirente
''' and NmBandeira. _obter, _excluir, _existe and _obterNoCheckSum each take that triple in the same
''' order, with the two names as ByRef Strings. _consultar adds a Byte filter that is not part of
''' the key. A separate member returns an Integer for a user, with no acquirer or brand.
''' </summary>
Public Interface IParametroRecebimentoTEFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdTipoRecebimento is a Byte, so it holds 0 to 255. It appears only as a filter, and the
    ''' keyed members identify a row without it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdTipoRecebimento As Byte = 0, _
                               Optional ByVal NmAdquirente As String = "", _
                               Optional ByVal NmBandeira As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef NmAdquirente As String, _
                           ByRef NmBandeira As String) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NmAdquirente As String, _
                      ByRef NmBandeira As String)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef NmAdquirente As String, _
                         ByRef NmBandeira As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NmAdquirente As String, _
                             ByRef NmBandeira As String) As Integer

    ''' <summary>
    ''' This takes only CdPessoaUsuaria, passed ByVal, and answers with an Integer rather than a
    ''' Boolean.
    ''' </summary>
    Function _verificarSeExistePreAbastecimento(ByRef BDados As BancoDeDados, _
                                                ByVal CdPessoaUsuaria As Integer) As Integer
End Interface
