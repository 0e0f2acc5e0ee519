''' <summary>
''' Interface de acesso a dados do objeto LanContaGerencial.
''' </summary>
Public Interface ILanContaGerencialDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The three filters default to 0, and the same three values form the key of _obter, _excluir,
    ''' _existe and _obterNoCheckSum.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdContaGerencial As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal NoLancamento As Integer = 0) As Common.DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdContaGerencial As Integer,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoLancamento As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanContaGerencialBO As LanContaGerencialBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanContaGerencialBO As LanContaGerencialBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdContaGerencial As Integer,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoLancamento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdContaGerencial As Integer,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NoLancamento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdContaGerencial As Integer,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NoLancamento As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanContaGerencialBO As LanContaGerencialBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanContaGerencialBO As LanContaGerencialBO) As Boolean

    ''' <summary>
    ''' Returns Object, so under Option Strict On a caller must convert the result explicitly. The
    ''' interface fixes no concrete type for it.
    ''' </summary>
    Function _atualizarLancamentosEmContaGerencial(ByRef BDados As BancoDeDados,
                                                   ByVal CdPessoaUsuaria As Integer,
                                                   ByVal DtInicial As Date,
                                                   ByVal DtFinal As Date) As Object

    ''' <summary>
    ''' Besides DsSerieHD, the synthetic query takes CdPessoaUsuaria and a required date range.
    ''' </summary>
    Function _consultarDespesasSintetica(ByRef BDados As BancoDeDados,
                                         ByVal CdPessoaUsuaria As Integer,
                                         ByVal DsSerieHD As String,
                                         ByVal DtInicial As Date,
                                         ByVal DtFinal As Date) As Common.DbDataReader

    ''' <summary>
    ''' Takes no CdPessoaUsuaria and no dates, only DsSerieHD and CdContaGerencial. A caller cannot
    ''' narrow this query by user or period as it can the synthetic one.
    ''' </summary>
    Function _consultarDespesasAnalitica(ByRef BDados As BancoDeDados,
                                         ByVal DsSerieHD As String,
                                         ByVal CdContaGerencial As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Identifies what to remove by NoEntrada together with the user, not by the three-part key of
    ''' _excluir.
    ''' </summary>
    Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados,
                                         ByVal CdPessoaUsuaria As Integer,
                                         ByVal NoEntrada As Integer)

    ''' <summary>
    ''' This deletion and the inclusion below take exactly the same ByVal inputs. Nothing in either
    ''' signature enforces an order between the two calls.
    ''' </summary>
    Sub _excluirLancamentoContaGerencialContaAReceber(ByRef BDados As BancoDeDados,
                                                      ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdContaAReceber As Integer)

    Sub _incluirLancamentoContaGerencialContaAReceber(ByRef BDados As BancoDeDados,
                                                      ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdContaAReceber As Integer)

    ''' <summary>
    ''' Returns a Decimal, which keeps amounts in exact decimal scale rather than binary floating
    ''' point. It takes the same inputs as the two CdContaAReceber procedures above.
    ''' </summary>
    Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdContaAReceber As Integer) As Decimal

End Interface
