Imports System.Data.Common
''' <summary>
''' Contract for DesbloqueioBico records keyed by CdDesbloqueioBico with CdPessoaUsuaria, with no
''' checksum members.
''' </summary>
Public Interface IDesbloqueioBicoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdBico is a Byte, so its values run from 0 to 255, and 0 is also its default. The two
    ''' card-identification filters are Strings that default to empty.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = 0, Optional ByVal CdDesbloqueioBico As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsIdentificacaoCartaoCliente As String = "", Optional ByVal DsIdentificacaoCartaoFrentista As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DesbloqueioBicoBO As DesbloqueioBicoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DesbloqueioBicoBO As DesbloqueioBicoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    ''' <summary>
    ''' Returns an Integer for the same key pair that _obter, _excluir and _existe take.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

End Interface
