''' <summary>
''' Declares database access for TEF parameter rows keyed by IdCliente and IdTefHouse rather than by
''' CdPessoaUsuaria. Fetch, delete, existence and checksum each take that pair in the same order.
''' _consultar also accepts a store description, and insert and update take a ParametroTEFBO.
''' </summary>
Public Interface IParametroTEFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DsLoja defaults to an empty string and is only a filter. The keyed members identify a row by
    ''' the two Integers alone.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal IdCliente As Integer = 0, _
                               Optional ByVal IdTefHouse As Integer = 0, _
                               Optional ByVal DsLoja As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef IdCliente As Integer, _
                           ByRef IdTefHouse As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef IdCliente As Integer, _
                      ByRef IdTefHouse As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef IdCliente As Integer, _
                         ByRef IdTefHouse As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef IdCliente As Integer, _
                             ByRef IdTefHouse As Integer) As Integer


End Interface
