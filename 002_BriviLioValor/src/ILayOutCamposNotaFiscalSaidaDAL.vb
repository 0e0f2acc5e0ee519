''' <summary>
''' Interface de acesso a dados do objeto LayOutCamposNotaFiscalSaida.
''' </summary>
Public Interface ILayOutCamposNotaFiscalSaidaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' NmCampo is a String, and it appears here as a filter and in the members below as part of the
    ''' key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal NmCampo As String = "") As Common.DbDataReader

    ''' <summary>
    ''' A record is addressed by CdPessoaUsuaria plus the String NmCampo, here and in _excluir,
    ''' _existe and _obterNoCheckSum. Both are ByRef, so an implementation can replace the caller's
    ''' String.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NmCampo As String) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NmCampo As String)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NmCampo As String) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NmCampo As String) As Integer

    ''' <summary>
    ''' The record checksum members take the whole LayOutCamposNotaFiscalSaidaBO, while the table
    ''' members take only BDados and the validate call returns a Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) As Boolean

End Interface
