''' <summary>
''' Declares data access for AutomacaoBomba records, keyed by CdAutomacaoBomba and CdPessoaUsuaria.
''' It has the usual query, write, existence and NoCheckSum members plus PAF checksum members per
''' record and per table. Three members go beyond that set.
''' _verificarDiferencaDeContadorAbastecimentoEAutomacao needs only BancoDeDados and returns a
''' String. _obterComputadorDaAutomacao returns a String for a given AutomacaoBombaBO.
''' _atualizarDtUltimoVerificacaoSemAbastecimento takes the two key values. In that last member
''' CdPessoaUsuaria is passed by value and CdAutomacaoBomba by reference, so only the latter could
''' be written back to the caller.
''' </summary>
Public Interface IAutomacaoBombaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdAutomacaoBomba As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdAutomacaoBomba As Int32,
            ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
    Function _verificarDiferencaDeContadorAbastecimentoEAutomacao(ByRef BDados As BancoDeDados) As String
    Function _obterComputadorDaAutomacao(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As String
    Sub _atualizarDtUltimoVerificacaoSemAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer)
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As Boolean
End Interface
