' Receipts tied to a fiscal coupon are stored as rows found by five values: user-person code,
' issue date, coupon number, printer number and receipt number. Besides the CRUD and checksum
' members, there is a lookup that uses the first four of these.
Imports System.Data.Common

Partial Public Interface IRecebimentoCupomDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtEmissao defaults to Nothing, which for a Date is Date.MinValue. NoImpressora is a Byte,
    ''' limited to 0 through 255.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoRecebimento As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The Date key part carries a time of day, so two values for the same day with different times
    ''' do not match as equal.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' This BO parameter has a different name from the one in the update member. Callers using
    ''' named arguments through this interface must use this name.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProRecebimentoCupomBOmocaoBO As RecebimentoCupomBO) As Boolean
#End Region

    ''' <summary>
    ''' The key is taken without NoRecebimento, and the result is an Integer rather than a Boolean,
    ''' so the value can carry more than just whether a row exists.
    ''' </summary>
    Function _existeRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer


End Interface
