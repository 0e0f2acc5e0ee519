''' <summary>
''' Declares database access for LMC parameter rows keyed by CdPessoaUsuaria and CdProduto. Beside
''' the lookup, fetch, insert, update, delete, existence and checksum members, it declares four PAF
''' checksum routines on two levels. The record level takes a ParametroLmcBO, and the table level
''' takes only the connection. The update routines return nothing, while the validation routines
''' report through a Boolean.
''' </summary>
Public Interface IParametroLmcDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdProduto As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef CdProduto As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProduto As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdProduto As Integer) As Integer


    ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO)
    ''' <summary>
    ''' This takes neither a key nor a BO, only the connection, unlike the record-level routine
    ''' declared just above.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' The record to check comes in as a ByRef ParametroLmcBO, and the outcome comes back as a
    ''' Boolean.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroLmcBO As ParametroLmcBO) As Boolean

End Interface
