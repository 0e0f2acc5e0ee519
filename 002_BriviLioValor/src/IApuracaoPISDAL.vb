''' <summary>
''' Declares data access for ApuracaoPIS records keyed by CdPessoaUsuaria, NoAno and NoMes, all
''' three required by _obter, _excluir, _existe and _obterNoCheckSum. _consultar turns the keys into
''' optional Int32 filters that default to 0, so 0 cannot serve as a criterion distinct from
''' omission. Reads come back as a DbDataReader. PAF checksum members exist both for a single
''' ApuracaoPISBO and for the whole table, and only the validate members return Boolean.
''' </summary>
Public Interface IApuracaoPISDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdPessoaUsuaria As Int32 = Nothing,
            Optional NoAno As Int32 = Nothing,
            Optional NoMes As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Int32,
            ByRef NoAno As Int32,
            ByRef NoMes As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ApuracaoPISBO As ApuracaoPISBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ApuracaoPISBO As ApuracaoPISBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoPISBO As ApuracaoPISBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoPISBO As ApuracaoPISBO) As Boolean
End Interface
