''' <summary>
''' Declares CRUD and checksum operations for records identified by the pair
''' CdDescontinuidadeEncerranteBico and CdPessoaUsuaria, all run against a caller-supplied
''' BancoDeDados. Per-record checksum calls take the whole BO, while the table-level refresh and
''' validate take only the handle. Updating and checking are therefore separate calls that the
''' caller sequences.
''' </summary>
Public Interface IDescontinuidadeEncerranteBicoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to 0, so a call with no filters passes zeros, and only the
    ''' implementation decides what that selects.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDescontinuidadeEncerranteBico As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' Answers only True or False for one BO, so it cannot report which value disagreed.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) As Boolean

End Interface
