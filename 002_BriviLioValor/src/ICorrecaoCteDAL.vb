Imports System.Data.Common
''' <summary>
''' Contract for CorrecaoCte records keyed by CdCorrecaoCte with CdPessoaUsuaria, plus two lookups
''' driven by a CTe number instead of that key.
''' </summary>
Public Interface ICorrecaoCteDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCorrecaoCte As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEnvioInicial As Date = Nothing, Optional ByVal DtEnvioFinal As Date = Nothing, Optional ByVal NoCTe As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CorrecaoCteBO As CorrecaoCteBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CorrecaoCteBO As CorrecaoCteBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' CdPessoaUsuaria is ByVal but NoCTe is ByRef, so the implementation may write back to the
    ''' caller's variable. _obterUltimaCartaCorrecao below takes both ByVal and returns a String
    ''' instead of an Integer.
    ''' </summary>
    Function _obterNoSequencialCartaCorrecaoCTe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef NoCTe As Integer) As Integer

    Function _obterUltimaCartaCorrecao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer) As String

End Interface
