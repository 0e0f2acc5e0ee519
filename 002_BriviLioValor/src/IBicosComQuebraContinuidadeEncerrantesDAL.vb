''' <summary>
''' Declares data access for Bico encerrante-continuity-break records, with CRUD, existence,
''' NoCheckSum and PAF checksum members. Most members take only BDados, so _obter, _excluir and
''' _existe carry no row identifier in their signatures. Only _bicoComQuebraContinuidadeEncerrantes
''' narrows its result, by user code.
''' </summary>
Public Interface IBicosComQuebraContinuidadeEncerrantesDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO)
    Sub _excluir(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Int32
    Function _obterBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados) As Common.DbDataReader
    ''' <summary>
    ''' Answers with an Int32 rather than the Boolean that _existe returns.
    ''' </summary>
    Function _existeBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) As Boolean
    ''' <summary>
    ''' The only member scoped by CdPessoaUsuaria, which it takes ByVal.
    ''' </summary>
    Function _bicoComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader
End Interface
