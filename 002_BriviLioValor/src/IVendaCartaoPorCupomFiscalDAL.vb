' Declares data access for card rows tied to a fiscal receipt, with standard members and PAF
' checksum members. The key has six parts: CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao,
' NoCupomFiscal and NoImpressora. _obter, _excluir, _existe and _obterNoCheckSum require all six,
' in that order. The last four parts are the same fields IVenda uses to identify a sale.
Imports System.Data.Common

Public Interface IVendaCartaoPorCupomFiscalDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Every key part is optional here. DtEmissao defaults to Nothing, which for a Date is 1/1/0001
    ''' 00:00:00 (Date.MinValue), not a null value. For example, calling with only NoCupomFiscal:=15
    ''' leaves DtEmissao at 1/1/0001, NoImpressora at 0 and the other codes at 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdCartao As Integer = 0,
                        Optional CdPessoaUsuaria As Integer = 0,
                        Optional CdTipoCartao As Integer = 0,
                        Optional DtEmissao As Date = Nothing,
                        Optional NoCupomFiscal As Integer = 0,
                        Optional NoImpressora As Byte = 0) As DbDataReader

    ''' <summary>
    ''' Parameters are ByRef, so an implementer may overwrite any variable the caller passes;
    ''' literals are still accepted because Visual Basic passes them through a temporary.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdCartao As Integer,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef CdTipoCartao As Integer,
                    ByRef DtEmissao As Date,
                    ByRef NoCupomFiscal As Integer,
                    ByRef NoImpressora As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdCartao As Integer,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef CdTipoCartao As Integer,
                 ByRef DtEmissao As Date,
                 ByRef NoCupomFiscal As Integer,
                 ByRef NoImpressora As Byte)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdCartao As Integer,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef CdTipoCartao As Integer,
                     ByRef DtEmissao As Date,
                     ByRef NoCupomFiscal As Integer,
                     ByRef NoImpressora As Byte) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdCartao As Integer,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef CdTipoCartao As Integer,
                              ByRef DtEmissao As Date,
                              ByRef NoCupomFiscal As Integer,
                              ByRef NoImpressora As Byte) As Integer

#End Region

#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO) As Boolean

#End Region


End Interface
