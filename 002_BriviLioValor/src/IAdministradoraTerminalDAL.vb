''' <summary>
''' Declares data access for AdministradoraTerminal records, keyed by the pair
''' CdAdministradoraTerminal and CdPessoaUsuaria, with every member receiving BancoDeDados by
''' reference. _consultar takes both keys as optional filters defaulting to Nothing, which for Int32
''' is 0, so an explicit 0 cannot be told apart from an omitted filter. _consultar and _obter return
''' a DbDataReader. Writes and the per-record PAF checksum members take a whole
''' AdministradoraTerminalBO, while the table-level PAF pair needs only BancoDeDados.
''' </summary>
Public Interface IAdministradoraTerminalDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdAdministradoraTerminal As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdAdministradoraTerminal As Int32,
            ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraTerminalBO As AdministradoraTerminalBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraTerminalBO As AdministradoraTerminalBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraTerminal As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraTerminal As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraTerminal As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraTerminalBO As AdministradoraTerminalBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraTerminalBO As AdministradoraTerminalBO) As Boolean
End Interface
