' Declares the data-access contract for curva ABC parameters keyed by CdParametroCurvaABC together
' with CdPessoaUsuaria, so one user can hold several parameter rows. It offers read, write, delete
' and existence members through BancoDeDados, plus record and table checksum update and validate
' members.
Imports System.Data.Common

Public Interface IParametroCurvaABCDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional CdParametroCurvaABC As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As DbDataReader

    ''' <summary>
    ''' The key order, CdParametroCurvaABC then CdPessoaUsuaria, repeats in _excluir, _existe and
    ''' _obterNoCheckSum. Both parts are Integer, so swapped arguments compile without error.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO) As Boolean

#End Region

End Interface
