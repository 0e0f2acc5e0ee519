''' <summary>
''' Declares database access for staff time-record rows keyed by CdFuncionario, CdPessoaUsuaria and
''' the Date DtPonto. Fetch, delete, existence and checksum each take that triple in the same order.
''' _consultar takes the triple as optional filters. Four PAF checksum routines work per record,
''' from a PontoFuncionarioBO, or per table, from the connection only, and the validation routines
''' report through a Boolean.
''' </summary>
Public Interface IPontoFuncionarioDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdFuncionario As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal DtPonto As Date = Nothing) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' DtPonto is a VB Date, which carries a time of day as well as a date. Whatever time part the
    ''' caller's value has goes into the key.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdFuncionario As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef DtPonto As Date) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdFuncionario As Integer, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef DtPonto As Date)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdFuncionario As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef DtPonto As Date) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdFuncionario As Integer, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef DtPonto As Date) As Integer


    ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO)
    ''' <summary>
    ''' This takes only the connection, while the record-level update needs a PontoFuncionarioBO.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PontoFuncionarioBO As PontoFuncionarioBO) As Boolean

End Interface
