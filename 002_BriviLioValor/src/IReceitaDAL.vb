' Declares the data-access contract for ReceitaBO records, keyed by CdPessoaUsuaria and NoReceita.
' It shares the query, CRUD and PAF checksum members of the sibling DAL interfaces and adds a
' Decimal _obterContrapartida and an Integer _existeEstornoDeDespesa. Four
' _obterChavesParaExclusao readers each return, for one NoReceita, keys tied to
' LancamentoContaBancaria, LancamentoContaCorrentePessoa, LancamentoCaixa or ContaAReceber.
Option Strict Off

Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IReceitaDAL


    ''' <summary>
    ''' _consultarIdentificador and _consultarSeqReceita both take only the BancoDeDados and both
    ''' return an Integer, so the compiler will not catch calling one in place of the other.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultarSeqReceita(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Omitted filters arrive as 0 for the Integers, "" for NmCliente and #12:00:00 AM#
    ''' (Date.MinValue) for both dates of the range.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DtLancamentoInicial As Date = #12:00:00 AM#, _
                        Optional DtLancamentoFinal As Date = #12:00:00 AM#, _
                        Optional NoNota As Integer = 0, _
                        Optional NoReceita As Integer = 0, _
                        Optional NmCliente As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoReceita As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ReceitaBO As ReceitaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ReceitaBO As ReceitaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoReceita As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoReceita As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoReceita As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef ReceitaBO As ReceitaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef ReceitaBO As ReceitaBO) As Boolean

    Function _obterContrapartida(ByRef BDados As BancoDeDados, _
                                 ByRef CdPessoaUsuaria As Integer, _
                                 ByRef NoReceita As Integer) As Decimal

    ''' <summary>
    ''' Returns an Integer rather than the Boolean that _existe returns, so callers test the number,
    ''' not a flag.
    ''' </summary>
    Function _existeEstornoDeDespesa(ByRef BDados As BancoDeDados, _
                                     ByRef CdPessoaUsuaria As Integer, _
                                     ByRef NoReceita As Integer) As Integer

    ''' <summary>
    ''' This function and the three after it take the same ByRef CdPessoaUsuaria and NoReceita, and
    ''' each returns a DbDataReader that the caller must close.
    ''' </summary>
    Function _obterChavesParaExclusaoLancamentoContaBancaria(ByRef BDados As BancoDeDados, _
                                                             ByRef CdPessoaUsuaria As Integer, _
                                                             ByRef NoReceita As Integer) As DbDataReader

    Function _obterChavesParaExclusaoLancamentoContaCorrentePessoa(ByRef BDados As BancoDeDados, _
                                                             ByRef CdPessoaUsuaria As Integer, _
                                                             ByRef NoReceita As Integer) As DbDataReader

    Function _obterChavesParaExclusaoLancamentoCaixa(ByRef BDados As BancoDeDados, _
                                                     ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef NoReceita As Integer) As DbDataReader

    Function _obterChavesParaExclusaoContaAReceber(ByRef BDados As BancoDeDados, _
                                                   ByRef CdPessoaUsuaria As Integer, _
                                                   ByRef NoReceita As Integer) As DbDataReader
End Interface
