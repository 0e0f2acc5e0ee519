' Declares data access for records joining a fueling, an accumulation and a user through a
' three-integer key. The obter, excluir, existe and checksum members all repeat that key in the
' same order.
Imports System.Data.Common

Public Interface IAcumuloFidelidadeAdministradoraAbastecimentoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
    ''' <summary>
    ''' This check breaks that order: it takes CdPessoaUsuaria before CdAbastecimento, and both are
    ''' ByVal. A positional call copied from the other members would swap the user and fueling
    ''' codes.
    ''' </summary>
    Function _verificarSeHouveAcumulo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean

End Interface
