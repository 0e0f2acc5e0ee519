' Declares the data-access contract for a record identified by four values together:
' CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF and NoNota. It provides identifier
' lookup, a filtered query and keyed get, insert, update, delete, existence and checksum members.
' Each member takes a BancoDeDados first, and row results come back as DbDataReader.
Imports System.Data.Common

Public Interface IAcumuloFidelidadeAdministradoraNotaSaidaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Each filter is optional. An argument left at 0 is indistinguishable from an explicit 0, so
    ''' the signature offers no way to ask for a real 0 separately.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0) As DbDataReader
    ''' <summary>
    ''' A row is keyed by CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF and NoNota.
    ''' CdTipoNF is a Byte, so an Integer above 255 throws OverflowException when converted.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO)
    ''' <summary>
    ''' _excluir, _existe and _obterNoCheckSum repeat the full four-part key ByRef, so an
    ''' implementation may overwrite any of the caller's key variables.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer

End Interface
