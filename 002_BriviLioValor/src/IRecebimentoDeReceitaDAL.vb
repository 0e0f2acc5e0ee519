' Declares the data-access contract for RecebimentoDeReceitaBO rows. Every keyed member identifies
' a row by three Integers in one order: CdPessoaUsuaria, NoRecebimento, NoReceita. _consultar
' accepts the same three as optional filters defaulting to 0, and the write subs take the whole
' business object. Checksums are maintained per record through the BO and per table through the
' BancoDeDados alone.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

Public Interface IRecebimentoDeReceitaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoRecebimento As Integer = 0, _
                        Optional NoReceita As Integer = 0) As DbDataReader

    ''' <summary>
    ''' The three keys are ByRef Integers passed by position. Swapping NoRecebimento and NoReceita
    ''' still compiles and sends each value to the other parameter; naming the arguments avoids it.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoRecebimento As Integer, _
                    ByRef NoReceita As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoRecebimento As Integer, _
                 ByRef NoReceita As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoRecebimento As Integer, _
                     ByRef NoReceita As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef NoRecebimento As Integer, _
                              ByRef NoReceita As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) As Boolean

End Interface
