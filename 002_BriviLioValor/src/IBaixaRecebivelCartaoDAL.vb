''' <summary>
''' Declares data access for BaixaRecebivelCartao records, keyed by CdBaixaRecebivelCartao and
''' CdPessoaUsuaria and reached through a BancoDeDados passed by reference. _consultar makes both
''' keys optional with a default of 0, so 0 equals omission. _excluir spells its keys as Integer
''' while its siblings say Int32; in VB these are the same type. No PAF checksum members are
''' declared.
''' </summary>
Public Interface IBaixaRecebivelCartaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdBaixaRecebivelCartao As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdBaixaRecebivelCartao As Int32,
            ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
End Interface
