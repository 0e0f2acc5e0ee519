''' <summary>
''' Declares data access for Banco records keyed by CdBanco alone, passed by reference alongside
''' BancoDeDados. _consultar filters optionally by CdBanco, defaulting to 0, and by NmBanco.
''' _excluir, _existe and _obterNoCheckSum spell the key, and the latter its result, as Integer
''' rather than Int32, which is the same type in VB. PAF checksum members cover both a single
''' BancoBO and the whole table.
''' </summary>
Public Interface IBancoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdBanco As Int32 = Nothing,
            Optional NmBanco As String = ""
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdBanco As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO) As Boolean
End Interface
