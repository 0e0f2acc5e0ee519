''' <summary>
''' Declares data access for ApuracaoCofins records, keyed by the three values CdPessoaUsuaria,
''' NoAno and NoMes. Every member takes BancoDeDados by reference. _consultar makes all three keys
''' optional Int32 filters defaulting to 0, so passing 0 cannot be told apart from leaving a filter
''' out. Reads return a DbDataReader. Besides the query, write, existence and NoCheckSum members, it
''' declares PAF checksum members at two levels: per record, taking an ApuracaoCofinsBO, and per
''' table, taking only BancoDeDados, with the two validate members returning Boolean.
''' </summary>
Public Interface IApuracaoCofinsDAL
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
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoCofinsBO As ApuracaoCofinsBO) As Boolean
End Interface
