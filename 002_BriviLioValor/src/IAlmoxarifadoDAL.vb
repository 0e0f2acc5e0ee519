''' <summary>
''' Declares data access for Almoxarifado records, keyed by CdAlmoxarifado together with
''' CdPessoaUsuaria and reached through a BancoDeDados passed by reference. _consultar can also
''' filter by NmAlmoxarifado. Its Int32 filters default to 0, so passing 0 is indistinguishable from
''' omitting them. Records come back as a DbDataReader, and no PAF checksum members are declared.
''' </summary>
Public Interface IAlmoxarifadoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdAlmoxarifado As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing,
            Optional NmAlmoxarifado As String = ""
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
             ByRef CdAlmoxarifado As Int32,
             ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AlmoxarifadoBO As AlmoxarifadoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AlmoxarifadoBO As AlmoxarifadoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
End Interface
