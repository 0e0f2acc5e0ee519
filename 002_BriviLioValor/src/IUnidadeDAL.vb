' Declares the data-access contract for unit records, each keyed by one String code, CdUnidade.
' Every member takes the caller's BancoDeDados first, so one instance can be passed through a
' whole series of calls. Reads return a DbDataReader, writes take a whole UnidadeBO, and the PAF
' region updates and validates checksums for each record and for the table.
Imports System.Data.Common

Public Interface IUnidadeDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Both filters default to an empty string when omitted, so a caller can pass either, both or
    ''' neither.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdUnidade As String = "", Optional DsUnidadeMedida As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdUnidade As String)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As Integer

#End Region

#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO) As Boolean

#End Region

End Interface
