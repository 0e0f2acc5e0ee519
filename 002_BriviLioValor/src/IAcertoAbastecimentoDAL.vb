' Declares data access for records keyed by user and record number, all going through a shared
' BancoDeDados passed ByRef, so an implementation could replace the caller's instance. Besides
' CRUD and existence checks, it exposes a stored checksum per record and PAF checksum update and
' validation at record and table level.
Imports System.Data.Common

Public Interface IAcertoAbastecimentoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is optional. Unset integers arrive as 0 and unset dates as Nothing, which for
    ''' Date means DateTime.MinValue rather than null.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal HrAcertoAbastecimentoInicial As Date = Nothing, Optional ByVal HrAcertoAbastecimentoFinal As Date = Nothing, Optional ByVal NoAcertoAbastecimento As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO) As Boolean

End Interface
