''' <summary>
''' Interface de acesso a dados do objeto LayoutCheque.
''' </summary>
Public Interface ILayoutChequeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdBanco is the only filter, and it is also the whole key. No CdPessoaUsuaria appears
    ''' anywhere in this interface.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdBanco As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' A record is addressed by CdBanco alone, here and in _excluir, _existe and _obterNoCheckSum.
    ''' It is passed ByRef, so the caller's variable can be changed.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdBanco As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LayoutChequeBO As LayoutChequeBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LayoutChequeBO As LayoutChequeBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdBanco As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdBanco As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdBanco As Integer) As Integer

    ''' <summary>
    ''' The record checksum update and validation take the whole LayoutChequeBO, while the table
    ''' pair needs only BDados.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LayoutChequeBO As LayoutChequeBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LayoutChequeBO As LayoutChequeBO) As Boolean

End Interface
