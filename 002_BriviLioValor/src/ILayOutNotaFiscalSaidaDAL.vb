''' <summary>
''' Interface de acesso a dados do objeto LayOutNotaFiscalSaida.
''' </summary>
Public Interface ILayOutNotaFiscalSaidaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The only filter is CdPessoaUsuaria, the same value that alone makes up the key of the
    ''' members below.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdPessoaUsuaria As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' CdPessoaUsuaria by itself addresses a record here and in _excluir, _existe and
    ''' _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' The record checksum update takes the BO, while the table update and both validations reduce
    ''' their result to nothing or a Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) As Boolean

End Interface
