''' <summary>
''' Declares data access for BandeiraCartaoContratoEDI records, whose key has four parts:
''' CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI and CdPessoaUsuaria. All four
''' are required by _obter, _excluir, _existe and _obterNoCheckSum. In _consultar three filters
''' default to Nothing, that is 0, but CdBandeiraCartaoEDI defaults to -1. Omitting that filter
''' therefore sends -1, while passing 0 sends a distinct 0. No PAF checksum members are declared.
''' </summary>
Public Interface IBandeiraCartaoContratoEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdAdministradoraCartaoEDI As Int32 = Nothing,
            Optional CdBandeiraCartao As Int32 = Nothing,
            Optional CdBandeiraCartaoEDI As Int32 = -1,
            Optional CdPessoaUsuaria As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdAdministradoraCartaoEDI As Int32,
            ByRef CdBandeiraCartao As Int32,
            ByRef CdBandeiraCartaoEDI As Int32,
            ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdBandeiraCartaoEDI As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdBandeiraCartaoEDI As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdBandeiraCartaoEDI As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
End Interface
