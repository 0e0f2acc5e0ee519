' Contract for reading and writing ContaDRE records, where every key-based member identifies one
' record by the pair CdContaDRE and CdPessoaUsuaria. Each member takes a BancoDeDados ByRef as its
' first argument. Writes take the whole ContaDREBO, and four members handle per-record and
' per-table checksums.
Imports System.Data.Common
Public Interface IContaDREDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Both filters are optional and default to 0, so either can be left out. They are ByVal, so
    ''' the caller's variables are never changed.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO) As Boolean

End Interface
