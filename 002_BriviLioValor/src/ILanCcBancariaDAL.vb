''' <summary>
''' Interface de acesso a dados do objeto LanCcBancaria.
''' </summary>
Public Interface ILanCcBancariaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdPessoaUsuaria is the first optional filter here, so a positional second argument filters
    ''' on the user. The two dates bound a range and default to Date.MinValue when omitted.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal NoLanCcBancaria As Integer = 0,
                        Optional ByVal DtInicial As Date = Nothing,
                        Optional ByVal DtFinal As Date = Nothing) As Common.DbDataReader

    ''' <summary>
    ''' CdPessoaUsuaria and NoLanCcBancaria form the key here and in _excluir, _existe and
    ''' _obterNoCheckSum. They are ByRef, so implementations can write back to the caller's
    ''' variables.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoLanCcBancaria As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanCcBancariaBO As LanCcBancariaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanCcBancariaBO As LanCcBancariaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoLanCcBancaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NoLanCcBancaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NoLanCcBancaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanCcBancariaBO As LanCcBancariaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanCcBancariaBO As LanCcBancariaBO) As Boolean

    Function _consultarLancamentoBancarioReceita(ByRef BDados As BancoDeDados,
                                                 ByVal CdPessoaUsuaria As Integer,
                                                 ByVal NoReceita As Integer) As Common.DbDataReader

    ''' <summary>
    ''' ILanCaixaGeralDAL declares a member with this same name and signature. A class implementing
    ''' both interfaces needs each one mapped in its Implements clauses.
    ''' </summary>
    Function _cosultarLancamentoCaixaGeralPorContaAPagar(ByRef BDados As BancoDeDados,
                                                         ByVal CdPessoaUsuaria As Integer,
                                                         ByVal NoContaAPagar As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Returns a String rather than a Boolean, so the caller receives text and must interpret it.
    ''' Its input is NoContaAPagar, not a bank launch number.
    ''' </summary>
    Function _regraQueImpedemExclusao(ByRef BDados As BancoDeDados,
                                      ByVal CdPessoaUsuaria As Integer,
                                      ByVal NoContaAPagar As Integer) As String

    ''' <summary>
    ''' Takes the same two key values as _excluir, but ByVal, so an implementation cannot alter the
    ''' caller's variables through this entry point.
    ''' </summary>
    Sub _excluirLanCcBancaria(ByRef BDados As BancoDeDados,
                              ByVal CdPessoaUsuaria As Integer,
                              ByVal NoLanCcBancaria As Integer)

    ''' <summary>
    ''' All eight parameters are required. IcConciliado is a Boolean here, so every call must choose
    ''' one state and has no "omitted" default like the -1 in ILanCaixaGeralDAL._consultar.
    ''' </summary>
    Function _consultarLancamentoBancarioConciliacao(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal CdConBan As Integer,
                                                     ByVal DtIncial As Date,
                                                     ByVal DtFinal As Date,
                                                     ByVal DsHistorico As String,
                                                     ByVal CdConciliacaoOFX As Integer,
                                                     ByVal IcConciliado As Boolean) As Common.DbDataReader

    ''' <summary>
    ''' DsListExtratos and DsListNoLancamentos both arrive as Strings whose format the
    ''' implementation defines. The Boolean result is the only outcome the caller sees.
    ''' </summary>
    Function _conciliarLancamentoBancario(ByRef BDados As BancoDeDados,
                                          ByVal CdPessoaUsuaria As Integer,
                                          ByVal CdConciliacaoOFX As Integer,
                                          ByVal DtConciliacao As Date,
                                          ByVal DsListExtratos As String,
                                          ByVal DsListNoLancamentos As String) As Boolean

    ''' <summary>
    ''' Takes no date, only CdConciliacaoOFX and the DsListNoLancBancario String, and reports its
    ''' outcome as a Boolean like the conciliation call.
    ''' </summary>
    Function _desconciliarLancamentoBancario(ByRef BDados As BancoDeDados,
                                             ByVal CdPessoaUsuaria As Integer,
                                             ByVal CdConciliacaoOFX As Integer,
                                             ByVal DsListNoLancBancario As String) As Boolean

End Interface
