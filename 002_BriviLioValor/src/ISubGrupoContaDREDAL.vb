' Declares create, read, update, delete and checksum calls for records identified by
' CdPessoaUsuaria and CdSubGrupoContaDRE. _incluir, _alterar and the record checksum members take
' a whole SubGrupoContaDREBO, while _obter, _excluir, _existe and _obterNoCheckSum take the two
' key Integers ByRef. Checksum members come in update and validate pairs at record and table
' level, and reads return a DbDataReader the caller must close.
Imports System.Data.Common
Public Interface ISubGrupoContaDREDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is Optional, defaulting to 0 or an empty string, so callers may pass any subset
    ''' by name; CdGrupoContaDRE appears only here.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdGrupoContaDRE As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdSubGrupoContaDRE As Integer = 0, Optional NmSubGrupoContaDRE As String = "") As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSubGrupoContaDRE As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSubGrupoContaDRE As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSubGrupoContaDRE As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSubGrupoContaDRE As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO) As Boolean
End Interface
