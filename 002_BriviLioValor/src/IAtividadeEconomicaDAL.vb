''' <summary>
''' Declares data access for AtividadeEconomica records, keyed by a single String,
''' CdAtividadeEconomica, without the CdPessoaUsuaria part that most DAL interfaces here include.
''' _consultar's only optional filter is that same key. _obter, _excluir, _existe and
''' _obterNoCheckSum take the key by reference. PAF checksum members are declared per record, taking
''' an AtividadeEconomicaBO, and per table, taking only BancoDeDados; the two validate members
''' return Boolean.
''' </summary>
Public Interface IAtividadeEconomicaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdAtividadeEconomica As String = ""
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdAtividadeEconomica As String
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO) As Boolean
End Interface
