' Declares the data-access contract for Recebimento records, which the keyed members identify by
' CdPessoaUsuaria and NoRecebimento. It shares the generic query, CRUD and PAF checksum members of
' the sibling DAL interfaces. It adds lookups that start from other keys (CdContaAReceber,
' CdTipoNF with NoNota, CdAbastecimento, CdDeposito), report readers scoped to one CdCaixa, and
' subs that update a single receipt given its key. Every member takes the caller's BancoDeDados
' ByRef first, and every reader is typed DbDataReader, which the caller must close.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Filters are Optional: Integers default to 0, Strings to "" and the two Inicial/Final date
    ''' pairs to Date.MinValue. IcResgateCheque is a Boolean with default False. IcDepositado and
    ''' IcSuprimento are Integers with default -1, so an omitted argument stays distinguishable from
    ''' an explicit 0 or 1. Pass filters by name, since many Integer slots sit side by side.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdCaixa As Integer = 0, _
                        Optional CdCmc7Rec As String = "", _
                        Optional CdContaAReceber As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdSequencialCartaFrete As Integer = 0, _
                        Optional CdTipoRecebimento As Integer = 0, _
                        Optional DtLancamentoInicial As Date = #12:00:00 AM#, _
                        Optional DtLancamentoFinal As Date = #12:00:00 AM#, _
                        Optional DtRecebimentoInicial As Date = #12:00:00 AM#, _
                        Optional DtRecebimentoFinal As Date = #12:00:00 AM#, _
                        Optional NoLancamentoCaixaGeral As Integer = 0, _
                        Optional NoLanCcBancaria As Integer = 0, _
                        Optional NoRecebimento As Integer = 0, _
                        Optional NmFuncionario As String = "", _
                        Optional CdBancoRec As Integer = 0, _
                        Optional NmIdDocumentoRec As String = "", _
                        Optional VlRecebimento As Integer = 0, _
                        Optional IcResgateCheque As Boolean = False, _
                        Optional IcDepositado As Integer = -1, _
                        Optional IcSuprimento As Integer = -1, _
                        Optional DsCampoOrderBy As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoRecebimento As Integer) As DbDataReader

    ''' <summary>
    ''' Both write subs take the RecebimentoBO ByRef, so the implementation can replace the caller's
    ''' reference, not only read its fields.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoBO As RecebimentoBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoBO As RecebimentoBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoRecebimento As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoRecebimento As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoRecebimento As Integer) As Integer

    ''' <summary>
    ''' This function and the next take CdContaAReceber ByRef but CdPessoaUsuaria ByVal. For the
    ''' same inputs, the first returns an Integer and the second a Decimal.
    ''' _obterRecebimentoPeloContaAReceber further down has the same inputs and Integer result but
    ''' takes both ByVal.
    ''' </summary>
    Function _obterRecebimentoPeloCdContaAReceber(ByRef BDados As BancoDeDados, _
                                                  ByVal CdPessoaUsuaria As Integer, _
                                                  ByRef CdContaAReceber As Integer) As Integer

    Function _obterValorDoRecebimentoPeloCdContaAReceber(ByRef BDados As BancoDeDados, _
                                                  ByVal CdPessoaUsuaria As Integer, _
                                                  ByRef CdContaAReceber As Integer) As Decimal

    Function _validarExclusaoDoRecebimento(ByRef BDados As BancoDeDados, _
                                           ByVal CdPessoaUsuaria As Integer, _
                                           ByRef NoRecebimento As Integer) As String

    ''' <summary>
    ''' Checksums are kept at two levels. The record-level _atualizar and _validar take a
    ''' RecebimentoBO, so the caller needs a populated object, while the table-level pair needs only
    ''' the BancoDeDados. Each _atualizar sub has a matching _validar function that returns a
    ''' Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoBO As RecebimentoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef RecebimentoBO As RecebimentoBO) As Boolean

    ''' <summary>
    ''' IcRecebimentoTransferenciaBancoNaoGerado is a required ByVal Boolean, so each call has to
    ''' state it explicitly. The next function takes the same CdPessoaUsuaria and CdCaixa without
    ''' that flag.
    ''' </summary>
    Function _recebimentoTransferenciaBanco(ByRef BDados As BancoDeDados, _
                                            ByVal CdPessoaUsuaria As Integer, _
                                            ByVal CdCaixa As Integer, _
                                            ByVal IcRecebimentoTransferenciaBancoNaoGerado As Boolean) As DbDataReader

    Function _conBanEmRecebimentoTransferenciaBanco(ByRef BDados As BancoDeDados, _
                                                    ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal CdCaixa As Integer) As DbDataReader

    Function _recebimentoPorCartaoNaoFaturado(ByRef BDados As BancoDeDados, _
                                              ByVal CdPessoaUsuaria As Integer, _
                                              ByVal CdCaixa As Integer) As DbDataReader

    ''' <summary>
    ''' Unlike its neighbours, it has no CdPessoaUsuaria. It takes two CgcCpf strings and a
    ''' DtRecebimento and returns a Decimal rather than a reader.
    ''' </summary>
    Function _obterAcumulosRecebimentoEmCheque(ByRef BDados As BancoDeDados,
                                                      ByVal CdCgcCpfEmitente As String,
                                                      ByVal CdCgcCpfTerceiro As String,
                                                      ByVal DtRecebimento As Date) As Decimal

    Function _obterRecebimentoPeloContaAReceber(ByRef BDados As BancoDeDados, _
                                                    ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal CdContaAReceber As Integer) As Integer

    Function _consultarRecebimentoNotaSaida(ByRef BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal CdTipoNF As Integer, _
                                          ByVal NoNota As Integer) As DbDataReader

    Function _consultarRecebimentoDaContaAReceber(ByRef BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal CdContaAReceber As Integer) As DbDataReader

    Function _recebimentosPorGrupo(ByRef BDados As BancoDeDados, _
                                   ByVal CdPessoaUsuaria As Integer, _
                                   ByVal CdCaixa As Integer) As DbDataReader

    ''' <summary>
    ''' Both trailing arguments are required. NoModoCalculoDinheiroNoCaixaVendasRecebimentos is an
    ''' Int32, the same type as Integer, and IcAgruparPorSangria is a Boolean. The other CdCaixa
    ''' reports around it take only CdPessoaUsuaria and CdCaixa.
    ''' </summary>
    Function _recebimentosSintetico(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal CdCaixa As Integer, _
                                    ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Int32, _
                                    ByVal IcAgruparPorSangria As Boolean) As DbDataReader

    Function _recebimentoAnalitico(ByRef BDados As BancoDeDados, _
                                   ByVal CdPessoaUsuaria As Integer, _
                                   ByVal CdCaixa As Integer) As DbDataReader

    Function _resumoDinheiro(ByRef BDados As BancoDeDados, _
                             ByVal CdPessoaUsuaria As Integer, _
                             ByVal CdCaixa As Integer) As DbDataReader

    ''' <summary>
    ''' NoTransacao is the only Long in this interface. An Integer argument widens to it implicitly,
    ''' but a 64-bit value must not pass through an Integer variable on its way here.
    ''' </summary>
    Sub _atualizarNoTransacaoNoRecebimemto(ByRef BDados As BancoDeDados, _
                                           ByVal CdPessoaUsuaria As Integer, _
                                           ByVal NoRecebimento As Integer, _
                                           ByVal NoTransacao As Long)

    ''' <summary>
    ''' Has no NoRecebimento parameter, so it cannot be pointed at one receipt; its only scope
    ''' argument is CdPessoaUsuaria.
    ''' </summary>
    Sub _corrigirTipoRecebimento(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer)

    Function _obterRecebimentoPeloCodigoAbastecimento(ByRef BDados As BancoDeDados, _
                                                ByRef CdPessoaUsuaria As Integer, _
                                                ByRef CdAbastecimento As Integer) As DbDataReader

    Function _obterRecebimentoDaNotaSaida(ByRef BDados As BancoDeDados, _
                                                ByVal CdPessoaUsuaria As Integer, _
                                                ByVal CdTipoNF As Integer, _
                                                ByVal NoNota As Integer) As DbDataReader

    ''' <summary>
    ''' CdTipoRecebimento comes before NoRecebimento and both are Integer, so a call with the two
    ''' swapped still compiles; naming the arguments avoids that.
    ''' </summary>
    Sub _mudarTipoRecebimento(ByRef BDados As BancoDeDados, _
                              ByVal CdPessoaUsuaria As Integer, _
                              ByVal CdTipoRecebimento As Integer, _
                              ByVal NoRecebimento As Integer)

    ''' <summary>
    ''' CdCaixa and CdTipoRecebimento are adjacent Integers, so the same positional mix-up compiles
    ''' here too.
    ''' </summary>
    Function _consultarRecebimentosNaoSangradosDoCaixa(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal CdCaixa As Integer, ByVal CdTipoRecebimento As Integer) As DbDataReader

    ''' <summary>
    ''' NoRecebimento precedes CdSangria, both Integer, so a call with the two swapped still
    ''' compiles.
    ''' </summary>
    Sub _atualizarRecebimentoComCdSangria(ByRef BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal NoRecebimento As Integer, _
                                          ByVal CdSangria As Integer)

    Function _verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(ByRef BDados As BancoDeDados, _
                      ByVal CdPessoaUsuaria As Integer, _
                      ByVal CdTipoNF As Integer, _
                      ByVal NoNota As Integer) As Integer

    Sub _desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaida(ByRef BDados As BancoDeDados, _
                                                                             ByVal CdPessoaUsuaria As Integer, _
                                                                             ByVal NoRecebimento As Integer)

    ''' <summary>
    ''' Returns a Boolean for one receipt. _excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiro
    ''' below takes exactly the same arguments.
    ''' </summary>
    Function _verificarSeRecebimentoETransacaoTEF(ByRef BDados As BancoDeDados, _
                                                  ByVal CdPessoaUsuaria As Integer, _
                                                  ByVal NoRecebimento As Integer) As Boolean

    Sub _excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiro(ByRef BDados As BancoDeDados, _
                                                                ByVal CdPessoaUsuaria As Integer, _
                                                                ByVal NoRecebimento As Integer)

    ''' <summary>
    ''' Takes both a NoRecebimento and a CdCmc7Rec and returns an Integer rather than a Boolean, so
    ''' callers compare the number themselves.
    ''' </summary>
    Function _verificaQuantidadeRecebimentoMesmoCmc7(ByRef BDados As BancoDeDados, _
                                        ByVal CdPessoaUsuaria As Integer, _
                                        ByVal NoRecebimento As Integer, _
                                        ByVal CdCmc7Rec As String) As Integer

    Function _verificarSeChequeJaFoiDepositado(ByRef BDados As BancoDeDados, _
                                               ByVal CdPessoaUsuaria As Integer, _
                                               ByVal NoRecebimento As Integer) As Integer

    Function _consultarChequeNoDeposito(ByRef BDados As BancoDeDados, _
                                        ByVal CdPessoaUsuaria As Integer, _
                                        ByVal CdDeposito As Integer) As DbDataReader

    ''' <summary>
    ''' All seven arguments are required and ByVal, with no defaults to fall back on. VlRecebimento
    ''' is Decimal, NoCheque is Integer, and DtInicial with DtFinal bound a date range.
    ''' </summary>
    Function _consultarChequeEmcarteira(ByRef BDados As BancoDeDados, _
                                        ByVal CdPessoaUsuaria As Integer, _
                                        ByVal NoRecebimento As Integer, _
                                        ByVal VlRecebimento As Decimal, _
                                        ByVal NoCheque As Integer, _
                                        ByVal DtInicial As Date, _
                                        ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' IcDepositado is a Boolean here, whereas the _consultar filter of the same name is an Integer
    ''' defaulting to -1; the two are not interchangeable.
    ''' </summary>
    Sub _atualizarSituacaoRecebimentoCheque(ByRef BDados As BancoDeDados, _
                                            ByVal CdPessoaUsuaria As Integer, _
                                            ByVal NoRecebimento As Integer, _
                                            ByVal IcDepositado As Boolean)

    ''' <summary>
    ''' Scoped by CdPessoaUsuaria and CdDescontoFidelidadeAdministradora only, with no
    ''' NoRecebimento.
    ''' </summary>
    Sub _transformarRecebimentoDaTransacaoParaDinheiro(ByRef BDados As BancoDeDados, _
                                                       ByVal CdPessoaUsuaria As Integer, _
                                                       ByVal CdDescontoFidelidadeAdministradora As Integer)

End Interface
