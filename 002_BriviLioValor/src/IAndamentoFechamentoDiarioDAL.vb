''' <summary>
''' Declares data access for AndamentoFechamentoDiario records, keyed by CdPessoaUsuaria plus
''' NoSequencia, with BancoDeDados passed by reference into every member. _consultar takes both keys
''' as optional Int32 filters whose Nothing default is 0, so an explicit 0 equals omission. _obter,
''' _excluir, _existe and _obterNoCheckSum need both keys. No PAF checksum members are declared.
''' </summary>
Public Interface IAndamentoFechamentoDiarioDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdPessoaUsuaria As Int32 = Nothing,
            Optional NoSequencia As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Int32,
            ByRef NoSequencia As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoSequencia As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoSequencia As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoSequencia As Int32) As Int32
End Interface
