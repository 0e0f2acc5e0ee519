' Declares data access for records keyed by CdPessoaUsuaria, DtDesativacao and an Integer
' NoTanque, with update and validate checksum pairs at record and table level. Key members take
' all three ByRef, while _incluir, _alterar and the record checksum members take a
' TanqueDesativadoBO.
Imports System.Data.Common
Public Interface ITanqueDesativadoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtDesativacao defaults to Nothing, which for a Date means Date.MinValue, not a null;
    ''' NoTanque is an Integer here but a Byte in ITanqueDAL.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtDesativacao As Date = Nothing, Optional NoTanque As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO) As Boolean
End Interface
