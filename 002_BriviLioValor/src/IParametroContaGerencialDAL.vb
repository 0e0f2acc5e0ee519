' Declares the data-access contract for conta gerencial parameters with one row per
' CdPessoaUsuaria. Besides the usual read, write, delete and existence members, it carries
' checksum members that update and validate either a single ParametroContaGerencialBO or the whole
' table.
Imports System.Data.Common

Public Interface IParametroContaGerencialDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' The BO is passed ByRef, so an implementation is able to replace the caller's reference as
    ''' well as change its fields.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO) As Boolean

#End Region

End Interface
