''' <summary>
''' Declares database access for rows keyed by the pair CdPessoaUsuaria and
''' CdProgramaFidelidadeAdministradora. Fetch, delete, existence and checksum each take that pair
''' ByRef in the same order. _consultar takes the pair as optional filters defaulting to 0, and
''' insert and update take the whole BO. One extra member, _consultarRegraAcumulo, returns a single
''' Integer for the pair.
''' </summary>
Public Interface IParametroProgramaFidelidadeAdministradoraDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef CdProgramaFidelidadeAdministradora As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProgramaFidelidadeAdministradora As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdProgramaFidelidadeAdministradora As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdProgramaFidelidadeAdministradora As Integer) As Integer
    
    ''' <summary>
    ''' This takes the same pair as _obterNoCheckSum, but both values are ByVal here, so nothing can
    ''' be written back. It returns one Integer rather than a reader.
    ''' </summary>
    Function _consultarRegraAcumulo(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal CdProgramaFidelidadeAdministradora As Integer) As Integer



End Interface
