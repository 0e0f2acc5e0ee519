' Declares data access for installment rows of EDI sales receipts: a query by optional credit
' date, card administrator, file, receipt, summary or establishment, plus lookup, insert, update,
' delete, existence and checksum calls. The two Runtime imports bring in namespaces that no member
' here names.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Public Interface IParcelaComprovanteDeVendaEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' When omitted, DtCreditoParcela arrives as a DateTime of zero ticks (DateTime.MinValue).
    ''' Omitted integer filters arrive as 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DtCreditoParcela As DateTime = Nothing,
                        Optional ByVal IdAdministradoraCartao As Integer = 0,
                        Optional ByVal IdArquivoEDI As Integer = 0,
                        Optional ByVal IdComprovanteVenda As Integer = 0,
                        Optional ByVal IdResumoDeVenda As Integer = 0,
                        Optional ByVal NoEstabelecimento As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' _obter, _excluir, _existe and _obterNoCheckSum take nothing but BDados, so no argument tells
    ''' them which installment to use.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
End Interface
