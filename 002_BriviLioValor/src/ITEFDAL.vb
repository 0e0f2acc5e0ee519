' Declares data access for TEF records keyed by three values: CdPessoaUsuaria, the DsTipoOperacao
' string and NoIdentificacao. Key-based members take those three ByRef, so an implementation could
' overwrite the caller's variables; _incluir, _alterar and the record checksum members take a
' TEFBO instead. Table and record checksum members come in update and validate pairs.
Imports System.Data.Common
Public Interface ITEFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Here the same three keys are Optional and ByVal, defaulting to 0, an empty string and 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO) As Boolean
End Interface
