' Declares data access for records tying an accumulation to a fiscal coupon through a five-part
' key: accumulation code, user, emission date, coupon number and printer number.
Imports System.Data.Common

Public Interface IAcumuloFidelidadeAdministradoraCupomFiscalDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtEmissao defaulting to Nothing arrives as DateTime.MinValue. NoImpressora is a Byte, which
    ''' limits printer numbers to 0 through 255, so a larger value fails conversion at the call
    ''' site.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO)
    ''' <summary>
    ''' Keys are passed ByRef, so the caller's own variables are handed over and can be written by
    ''' the implementation.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer

End Interface
