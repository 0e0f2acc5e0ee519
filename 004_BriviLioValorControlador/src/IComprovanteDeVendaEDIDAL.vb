' Declares data access for ComprovanteDeVendaEDIBO records. The filtered _consultar is the only
' call with selection arguments; the rest take BDados alone or with a BO.
Imports System.Data.Common

Public Interface IComprovanteDeVendaEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Seven Integer filters default to 0 and DtComprovanteVenda defaults to DateTime.MinValue, so
    ''' omitted values equal explicit zeros. Because the filters share one type, swapped positional
    ''' arguments compile silently.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DtComprovanteVenda As DateTime = Nothing, _
                        Optional ByVal IdAdministradoraCartao As Integer = 0, _
                        Optional ByVal IdArquivoEDI As Integer = 0, _
                        Optional ByVal IdComprovanteVenda As Integer = 0, _
                        Optional ByVal IdMotivoRejeicao As Integer = 0, _
                        Optional ByVal IdResumoDeVenda As Integer = 0, _
                        Optional ByVal IdTipoCaptura As Integer = 0, _
                        Optional ByVal NoEstabelecimento As Integer = 0 _
                        ) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados)

    Function _existe(ByRef BDados As BancoDeDados) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

End Interface
