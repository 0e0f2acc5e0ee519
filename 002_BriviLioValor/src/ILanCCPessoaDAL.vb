''' <summary>
''' Interface de acesso a dados do objeto LanCCPessoa.
''' </summary>
Public Interface ILanCCPessoaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdPessoa comes before CdPessoaUsuaria. A positional call such as _consultar(BDados, 7)
    ''' therefore filters on CdPessoa, and filtering on the user needs CdPessoaUsuaria:=7. The date
    ''' range comes as two Optional bounds, and each bound defaults to Date.MinValue.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdPessoa As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal DtLancamentoInicial As Date = Nothing,
                        Optional ByVal DtLancamentoFinal As Date = Nothing,
                        Optional ByVal NoLancamentoCcPessoa As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' The key is only CdPessoaUsuaria plus NoLancamentoCcPessoa, and CdPessoa is not part of it.
    ''' _excluir, _existe and _obterNoCheckSum use the same pair in the same order.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoLancamentoCcPessoa As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanCCPessoaBO As LanCCPessoaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanCCPessoaBO As LanCCPessoaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoLancamentoCcPessoa As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NoLancamentoCcPessoa As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NoLancamentoCcPessoa As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanCCPessoaBO As LanCCPessoaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanCCPessoaBO As LanCCPessoaBO) As Boolean

    ''' <summary>
    ''' Both arguments are ByVal, unlike the key-based members, so an implementation cannot change
    ''' the caller's values. It selects by NoReceita rather than by the launch number.
    ''' </summary>
    Function _consultarLancamentoContaCorreteReceita(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal NoReceita As Integer) As Common.DbDataReader

End Interface
