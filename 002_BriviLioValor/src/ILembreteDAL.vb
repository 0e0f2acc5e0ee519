''' <summary>
''' Interface de acesso a dados do objeto Lembrete.
''' </summary>
Public Interface ILembreteDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Both filters default to 0, and they are the same two values that form the key below.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdLembrete As Integer = 0,
                        Optional ByVal CdPessoa As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' A record is keyed by CdLembrete plus CdPessoa, not CdPessoaUsuaria. _excluir, _existe and
    ''' _obterNoCheckSum use that same pair and order.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdLembrete As Integer,
                    ByRef CdPessoa As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LembreteBO As LembreteBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LembreteBO As LembreteBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdLembrete As Integer,
                 ByRef CdPessoa As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdLembrete As Integer,
                     ByRef CdPessoa As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdLembrete As Integer,
                              ByRef CdPessoa As Integer) As Integer

    ''' <summary>
    ''' The record checksum members take the whole LembreteBO, while the table members take only
    ''' BDados and the validate call reports a Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LembreteBO As LembreteBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LembreteBO As LembreteBO) As Boolean

End Interface
