Imports System.Data.Common
''' <summary>
''' Contract for CteMDFe records identified by a five-part Integer key of CdPessoaEmitente,
''' CdPessoaUsuaria, CdTipoCTe, NoCTe and NoMDFe, with no checksum members.
''' </summary>
Public Interface ICteMDFeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The filters follow the key order and each defaults to 0. They are ByVal here, whereas
    ''' _obter, _excluir, _existe and _obterNoCheckSum take the same five values ByRef.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal NoCTe As Integer = 0, Optional ByVal NoMDFe As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer, ByRef NoMDFe As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CteMDFeBO As CteMDFeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CteMDFeBO As CteMDFeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer, ByRef NoMDFe As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer, ByRef NoMDFe As Integer) As Boolean

    ''' <summary>
    ''' Returns an Integer for the same five-part key that _obter reads.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer, ByRef NoMDFe As Integer) As Integer

End Interface
