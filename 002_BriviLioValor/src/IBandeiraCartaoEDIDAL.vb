''' <summary>
''' Declares data access for BandeiraCartaoEDI records keyed by CdBandeiraCartaoEDI alone. In
''' _consultar that filter defaults to -1 rather than 0, so a caller can pass 0 as a value distinct
''' from omission. NmBandeiraCartaoEDI is an optional text filter. No PAF checksum members are
''' declared.
''' </summary>
Public Interface IBandeiraCartaoEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdBandeiraCartaoEDI As Int32 = -1,
            Optional NmBandeiraCartaoEDI As String = ""
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdBandeiraCartaoEDI As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartaoEDI As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartaoEDI As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartaoEDI As Int32) As Int32
End Interface
