''' <summary>
''' Declares data access for Bairro records keyed by CdBairro alone, with no CdPessoaUsuaria in any
''' key. _consultar can filter on CdBairro and NmBairro and also on CdCidade and NmCidade. Its Int32
''' filters default to 0, so 0 cannot be passed as a criterion distinct from omission. Reads return
''' a DbDataReader. PAF checksum members exist per record, taking a BairroBO, and per table, taking
''' only BancoDeDados.
''' </summary>
Public Interface IBairroDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdBairro As Int32 = Nothing,
            Optional NmBairro As String = "",
            Optional CdCidade As Int32 = Nothing,
            Optional NmCidade As String = ""
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdBairro As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBairro As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBairro As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBairro As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO) As Boolean
End Interface
