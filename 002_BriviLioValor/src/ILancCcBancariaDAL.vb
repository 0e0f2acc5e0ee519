' Declares the data-access contract for LanCcBancaria records, which _obter, _excluir, _existe and
' _obterNoCheckSum all identify by the pair CdPessoaUsuaria and NoLanCcBancaria. Nearly every
' member takes the caller's BancoDeDados ByRef as its first argument. Results come back either as
' a Firebird reader, which the caller must close, or as a scalar. _incluir and _alterar take the
' whole LanCcBancariaBO instead of loose fields. The remaining functions reach entries from other
' keys such as NoRecebimentoCheque, CdDeposito, CdTipoDocumento or CdSangria.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface ILancCcBancariaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' All filters are Optional and can be given by name, e.g. _consultar(BDados,
    ''' CdPessoaUsuaria:=1, CdBanco:=3). Omitted Integers arrive as 0, Strings as "" and both dates
    ''' as #12:00:00 AM#, which VB reads as Date.MinValue (1 January 0001, midnight). Many filters
    ''' share the Integer type, so passing them by position can land a value in the wrong slot
    ''' without a compile error.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoLanCcBancaria As Integer = 0, _
                        Optional CdCmc7 As String = "", _
                        Optional CdTipoDocumento As Integer = 0, _
                        Optional CdTipoOperacaoFinanceira As Integer = 0, _
                        Optional DtLancamentoInicial As Date = #12:00:00 AM#, _
                        Optional DtLancamentoFinal As Date = #12:00:00 AM#, _
                        Optional CdReceita As Integer = 0, _
                        Optional CdDespesa As Integer = 0, _
                        Optional CdSangria As Integer = 0, _
                        Optional CdSuprimento As Integer = 0, _
                        Optional CgcCpfEmit As String = "", _
                        Optional NoCheque As Integer = 0, _
                        Optional CdRetorno As Integer = 0, _
                        Optional NmIdDocumento As String = "", _
                        Optional NoAgenciaBancaria As Integer = 0, _
                        Optional NoContaBancaria As String = "", _
                        Optional CdTipoContaBancaria As Integer = 0, _
                        Optional CdContaAPagar As Integer = 0, _
                        Optional CdContaAReceber As Integer = 0, _
                        Optional CdBanco As Integer = 0, _
                        Optional CgcCpf As String = "", _
                        Optional CdTipoLanCcBancaria As Integer = 0, _
                        Optional CdSistema As Integer = 0, _
                        Optional DsCampoOrderBy As String = "") As FbDataReader

    ''' <summary>
    ''' Takes the same filters as _consultar except DsCampoOrderBy. Here CdPessoaUsuaria is required
    ''' and ByVal, so this query cannot be issued without it.
    ''' </summary>
    Function _consultarDadosBancarios(ByRef BDados As BancoDeDados, _
                        ByVal CdPessoaUsuaria As Integer, _
                        Optional NoLanCcBancaria As Integer = 0, _
                        Optional CdCmc7 As String = "", _
                        Optional CdTipoDocumento As Integer = 0, _
                        Optional CdTipoOperacaoFinanceira As Integer = 0, _
                        Optional DtLancamentoInicial As Date = #12:00:00 AM#, _
                        Optional DtLancamentoFinal As Date = #12:00:00 AM#, _
                        Optional CdReceita As Integer = 0, _
                        Optional CdDespesa As Integer = 0, _
                        Optional CdSangria As Integer = 0, _
                        Optional CdSuprimento As Integer = 0, _
                        Optional CgcCpfEmit As String = "", _
                        Optional NoCheque As Integer = 0, _
                        Optional CdRetorno As Integer = 0, _
                        Optional NmIdDocumento As String = "", _
                        Optional NoAgenciaBancaria As Integer = 0, _
                        Optional NoContaBancaria As String = "", _
                        Optional CdTipoContaBancaria As Integer = 0, _
                        Optional CdContaAPagar As Integer = 0, _
                        Optional CdContaAReceber As Integer = 0, _
                        Optional CdBanco As Integer = 0, _
                        Optional CgcCpf As String = "", _
                        Optional CdTipoLanCcBancaria As Integer = 0, _
                        Optional CdSistema As Integer = 0) As FbDataReader

    ''' <summary>
    ''' CdPessoaUsuaria and NoLanCcBancaria are ByRef, so an implementation may write back into the
    ''' caller's variables. A literal or expression argument is still accepted, and any write-back
    ''' to it is discarded.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoLanCcBancaria As Integer) As FbDataReader

    ''' <summary>
    ''' The business object is passed ByRef, which lets the implementation replace the caller's
    ''' reference as well as read its fields.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LancCcBancariaBO As LanCcBancariaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LancCcBancariaBO As LanCcBancariaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoLanCcBancaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoLanCcBancaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoLanCcBancaria As Integer) As Integer

    Function _obterDadosLancCcBancariaPeloRecebimento(ByRef BDados As BancoDeDados, _
                                                      ByVal CdPessoaUsuaria As Integer, _
                                                      ByVal NoRecebimentoCheque As Integer) As FbDataReader

    Function _obterDadosLancCcBancariaPeloDeposito(ByRef BDados As BancoDeDados, _
                                                   ByVal CdPessoaUsuaria As Integer, _
                                                   ByVal CdDeposito As Integer) As FbDataReader

    ''' <summary>
    ''' Declared as DbDataReader while its neighbours return FbDataReader. FbDataReader derives from
    ''' DbDataReader, so callers that need Firebird-specific members must cast.
    ''' </summary>
    Function _obterContasBancariasPorTipoDeDocumento(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer, _
                                                     ByVal CdTipoDocumento As Integer) As DbDataReader

    ''' <summary>
    ''' The only member that takes an FbConnection instead of a BancoDeDados. The caller owns that
    ''' connection and must keep it usable until the returned reader is closed.
    ''' </summary>
    Function _obterCheque(ByRef FbConexao As FbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As FbDataReader

    Function _obterSangriaDoCheque(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer, _
                                   ByVal NoLanCcBancaria As Integer) As Integer

    Function _obterSuprimentoDoCheque(ByRef BDados As BancoDeDados,
                                      ByVal CdPessoaUsuaria As Integer, _
                                      ByVal NoLanCcBancaria As Integer) As Integer

    Function _obterSangriaCheque(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdSangria As Int32) As DbDataReader

End Interface
